' Loads rows keyed by company, year, worker key, RFC and concept, each with twelve monthly
' amounts, from an Excel sheet or a pipe-delimited text file into the "TrabAcumuladosNomina"
' staging book, then runs stored procedures against the staged rows. Prepare (Excel) and
' PrepareNew (text) load and check the source. Each then calls InsertAcumMaxivo, which truncates
' the staging table and bulk inserts normalized rows, and finally calls ValidaData and reports its
' table. Progress, results and failures reach the caller only through CLS_BackgroundCallBack
' events tagged by StepCustom. The ExectStoredMigration methods run later, read the CallBack
' property, and truncate the staging table again on success.
Imports System.IO
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports InvertNominaCore.DataLayer
Imports InvertNominaCore.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace BusinessLayer
    ''' <summary>
    ''' An instance holds one data-access object and one error table for its whole life. The error
    ''' table is built only in the constructor, so rows that GetDataToTXt records in one call remain
    ''' in DataError for later calls on the same instance.
    ''' </summary>
    Public Class CLS_ImportCatalogoNomina_BAL
        ''' <summary>
        ''' Data-access object behind truncating and clearing the staging rows, validation, the
        ''' revert checks and the year and month lists.
        ''' </summary>
        Dim ImportNominaDal As New CLS_ImportINomina_DAL
        ''' <summary>
        ''' Holds rejected text-file lines, one row per line, in the layout built by
        ''' CreateTableError. Every column is String so the raw bad text can be stored exactly as
        ''' read.
        ''' </summary>
        Dim dtError As DataTable
        ''' <summary>
        ''' Set once InsertHeadersError has filled the error row's identifying columns for the
        ''' current text line. It also decides whether that line goes to dtError instead of the
        ''' parsed table.
        ''' </summary>
        Dim insertedHeadersError As Boolean
        ''' <summary>
        ''' Set when any monthly amount on the current text line fails to parse, so the month
        ''' message is appended once rather than once per month.
        ''' </summary>
        Dim monthErrorCatch As Boolean

        ''' <summary>
        ''' Target of the events raised by ExectStoredMigration and ExectStoredMigrationbyMonth,
        ''' which read it directly and need it set beforehand. Prepare, PrepareNew and Preparee take
        ''' their callback as a parameter instead.
        ''' </summary>
        Property CallBack As CLS_BackgroundCallBack

        ''' <summary>
        ''' The error table has to exist before GetDataToTXt or PrepareNew write to or read dtError.
        ''' </summary>
        Sub New()
            CreateTableError()
        End Sub

        ''' <summary>
        ''' Returns the same DataTable reference that GetDataToTXt appends to. Assigning a table
        ''' here replaces the one that PrepareNew later reports.
        ''' </summary>
        Property DataError As DataTable
            Set(value As DataTable)
                dtError = value
            End Set
            Get
                Return dtError
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the text layout, with INDEX holding the 1-based line number and MENSAJE holding
        ''' the comma-terminated list of problems found on that line.
        ''' </summary>
        Sub CreateTableError()
            dtError = New DataTable
            dtError.Columns.Add("INDEX", GetType(String))
            dtError.Columns.Add("EMPRESA", GetType(String))
            dtError.Columns.Add("ANIO", GetType(String))
            dtError.Columns.Add("CLAVE_TRABAJADOR", GetType(String))
            dtError.Columns.Add("RFC_TRABAJADOR", GetType(String))
            dtError.Columns.Add("CLAVE_CONCEPTO", GetType(String))
            dtError.Columns.Add("TIPO", GetType(String))
            dtError.Columns.Add("ENERO", GetType(String))
            dtError.Columns.Add("FEBRERO", GetType(String))
            dtError.Columns.Add("MARZO", GetType(String))
            dtError.Columns.Add("ABRIL", GetType(String))
            dtError.Columns.Add("MAYO", GetType(String))
            dtError.Columns.Add("JUNIO", GetType(String))
            dtError.Columns.Add("JULIO", GetType(String))
            dtError.Columns.Add("AGOSTO", GetType(String))
            dtError.Columns.Add("SEPTIEMBRE", GetType(String))
            dtError.Columns.Add("OCTUBRE", GetType(String))
            dtError.Columns.Add("NOVIEMBRE", GetType(String))
            dtError.Columns.Add("DICIEMBRE", GetType(String))
            dtError.Columns.Add("CLAVE_SAT", GetType(String))
            dtError.Columns.Add("MENSAJE", GetType(String))
        End Sub

        ''' <summary>
        ''' Copies the identifying fields from the row being parsed into the error row and marks the
        ''' line as failed. Callers check insertedHeadersError first, so this runs at most once per
        ''' line, and each failing field then writes its own raw text over its column.
        ''' </summary>
        Sub InsertHeadersError(ByVal index As Int16, ByVal rowbase As DataRow, ByVal rowData As DataRow)
            rowbase("INDEX") = index
            rowbase("EMPRESA") = rowData("EMPRESA").ToString
            rowbase("ANIO") = rowData("ANIO").ToString
            rowbase("CLAVE_TRABAJADOR") = rowData("CLAVE_TRABAJADOR").ToString
            rowbase("RFC_TRABAJADOR") = rowData("RFC_TRABAJADOR").ToString
            rowbase("CLAVE_CONCEPTO") = rowData("CLAVE_CONCEPTO").ToString
            rowbase("TIPO") = rowData("TIPO").ToString
            rowbase("CLAVE_SAT") = rowData("CLAVE_SAT").ToString
            insertedHeadersError = True
        End Sub

        ''' <summary>
        ''' Loads the workbook and looks for a sheet named Hoja1. It fires ERROR when that sheet is
        ''' absent or any step throws.
        ''' </summary>
        Sub Preparee(ByVal CallBack As CLS_BackgroundCallBack, ByVal Path As String)
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Cargando Excel", .MssgDet = "Este proceso puede demorar varios minutos."})


                Dim ds As DataSet = GetDataToExcel(Path)
                Dim dt As DataTable
                If ds.Tables.Contains("Hoja1") Then
                    dt = ds.Tables("Hoja1")

                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = "no existe hoja"})
                End If
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message})
            End Try
        End Sub



        ''' <summary>
        ''' Formatting a String with {0:n} leaves it unchanged, so CDbl parses the text with the
        ''' current culture and the result is rounded to two decimals; for example "1234.567"
        ''' becomes 1234.57. Text that CDbl cannot parse makes this throw, which aborts
        ''' InsertAcumMaxivo for the whole load.
        ''' </summary>
        Function ConvertValue(ByVal dato As String) As Decimal
            Dim valueDec As Decimal
            Try
                Dim vlNumeric As Double = CDbl(String.Format("{0:n}", dato))
                valueDec = CDec(Math.Round(vlNumeric, 2))
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return valueDec
        End Function

        ''' <summary>
        ''' Picks the reader by a case-sensitive extension compare: only ".xls" exactly goes to
        ''' GetExcelData, and every other extension, including ".XLS" and ".xlsx", goes to
        ''' GetDataOfExcel. Failures are rethrown with a GetDataToExcel prefix, which shows up in
        ''' Prepare's ERROR message.
        ''' </summary>
        Function GetDataToExcel(ByVal Path As String) As DataSet
            Try
                Dim fi As New FileInfo(Path)
                If fi.Extension.Equals(".xls") Then
                    Return CLS_Excel.GetExcelData(Path)
                Else
                    Return CLS_Excel.GetDataOfExcel(Path)
                End If


            Catch ex As Exception
                Throw New Exception(String.Format("GetDataToExcel:  {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Parses a pipe-delimited file into a typed table whose column names match what
        ''' InsertAcumMaxivo reads, and sends each line that fails the RFC, year or amount checks to
        ''' dtError instead. Only lines with exactly 21 fields are considered. Other lines are
        ''' dropped silently but still advance the line counter, so INDEX in dtError stays the
        ''' file's line number.
        ''' </summary>
        Private Function GetDataToTXt(ByVal path As String) As DataTable
            Try
                Dim fi As New FileInfo(path)
                If fi.Extension.Equals(".txt") Then

                    Dim reader As StreamReader = New StreamReader(path)

                    ' With CLAVE_SAT always present this table has 19 columns, which is the count
                    ' PrepareNew checks for.
                    Dim dtt As New DataTable
                    dtt.Columns.Add("EMPRESA", GetType(String))
                    dtt.Columns.Add("ANIO", GetType(Int32))
                    dtt.Columns.Add("CLAVE_TRABAJADOR", GetType(String))
                    dtt.Columns.Add("RFC_TRABAJADOR", GetType(String))
                    dtt.Columns.Add("CLAVE_CONCEPTO", GetType(String))
                    dtt.Columns.Add("TIPO", GetType(String))
                    dtt.Columns.Add("ENERO", GetType(Decimal))
                    dtt.Columns.Add("FEBRERO", GetType(Decimal))
                    dtt.Columns.Add("MARZO", GetType(Decimal))
                    dtt.Columns.Add("ABRIL", GetType(Decimal))
                    dtt.Columns.Add("MAYO", GetType(Decimal))
                    dtt.Columns.Add("JUNIO", GetType(Decimal))
                    dtt.Columns.Add("JULIO", GetType(Decimal))
                    dtt.Columns.Add("AGOSTO", GetType(Decimal))
                    dtt.Columns.Add("SEPTIEMBRE", GetType(Decimal))
                    dtt.Columns.Add("OCTUBRE", GetType(Decimal))
                    dtt.Columns.Add("NOVIEMBRE", GetType(Decimal))
                    dtt.Columns.Add("DICIEMBRE", GetType(Decimal))
                    dtt.Columns.Add("CLAVE_SAT", GetType(String))
                    ' The 1-based line number written to INDEX. It advances for every line read,
                    ' including skipped ones.
                    Dim index As Int64 = 1
                    While Not reader.EndOfStream
                        ' Both flags describe one line and must be reset before parsing it;
                        ' otherwise one bad line would send every following line to dtError.
                        insertedHeadersError = False
                        monthErrorCatch = False
                        ' Split keeps empty fields, so "a||b" gives three entries, and an empty
                        ' amount field later fails Convert.ToDecimal.
                        Dim data As String() = reader.ReadLine().Split("|")
                        Dim row As DataRow = dtt.NewRow
                        ' A fresh error row is prepared for every line, but it is added to dtError
                        ' only when InsertHeadersError has run for that line.
                        Dim rowError As DataRow = dtError.NewRow
                        ' Field map: 1 company, 2 year, 3 worker key, 4 RFC, 5 concept, 6 type, 7
                        ' to 18 January to December, 19 SAT key. Field 20 is not read.
                        If data.Length = 21 Then
                            'Data(0) no utilizado
                            row("EMPRESA") = data(1).ToString
                            row("CLAVE_TRABAJADOR") = data(3).ToString

                            row("CLAVE_CONCEPTO") = data(5).ToString
                            row("TIPO") = data(6).ToString
                            row("CLAVE_SAT") = data(19).ToString

                            ' CLS_RegEx.IsRFCValid checks the RFC format. A failing RFC leaves the
                            ' parsed row's RFC unset and records the raw text with an "RFC
                            ' Inválido," note.
                            If CLS_RegEx.IsRFCValid(data(4).ToString) Then
                                row("RFC_TRABAJADOR") = data(4).ToString
                            Else
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("RFC_TRABAJADOR") = data(4).ToString
                                rowError("MENSAJE") += "RFC Inválido,"
                            End If

                            ' Convert.ToDecimal uses the current culture, so a year containing
                            ' letters or an empty field lands in the catch, and the raw text is
                            ' kept in the error row with its own note.
                            Try 'ANIO
                                row("ANIO") = Convert.ToDecimal(data(2).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("ANIO") = data(2).ToString
                                rowError("MENSAJE") += "AÑO: Formato incorrecto,"
                            End Try

                            ' Each month is parsed in its own Try, so one line reports every bad
                            ' month, not only the first. The raw text is kept in that month's
                            ' column and the shared message is added after December.
                            Try 'ENERO
                                row("ENERO") = Convert.ToDecimal(data(7).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("ENERO") = data(7).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'FEBRERO
                                row("FEBRERO") = Convert.ToDecimal(data(8).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("FEBRERO") = data(8).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'MARZO
                                row("MARZO") = Convert.ToDecimal(data(9).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("MARZO") = data(9).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'ABRIL
                                row("ABRIL") = Convert.ToDecimal(data(10).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("ABRIL") = data(10).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'MAYO
                                row("MAYO") = Convert.ToDecimal(data(11).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("MAYO") = data(11).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'JUNIO
                                row("JUNIO") = Convert.ToDecimal(data(12).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("JUNIO") = data(12).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'JULIO
                                row("JULIO") = Convert.ToDecimal(data(13).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("JULIO") = data(13).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'AGOSTO
                                row("AGOSTO") = Convert.ToDecimal(data(14).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("AGOSTO") = data(14).ToString
                                monthErrorCatch = True
                            End Try
                            Try 'SEPTIEMBRE
                                row("SEPTIEMBRE") = Convert.ToDecimal(data(15).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("SEPTIEMBRE") = data(15).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'OCTUBRE
                                row("OCTUBRE") = Convert.ToDecimal(data(16).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("OCTUBRE") = data(16).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'NOVIEMBRE
                                row("NOVIEMBRE") = Convert.ToDecimal(data(17).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If
                                rowError("NOVIEMBRE") = data(17).ToString
                                monthErrorCatch = True
                            End Try

                            Try 'DICIEMBRE
                                row("DICIEMBRE") = Convert.ToDecimal(data(18).ToString)
                            Catch ex As Exception
                                If Not insertedHeadersError Then
                                    InsertHeadersError(index, rowError, row)
                                End If

                                rowError("DICIEMBRE") = data(18).ToString
                                monthErrorCatch = True
                            End Try

                            ' Appended once per line however many months failed; for example, bad
                            ' January and March values give one note, with both raw values in
                            ' their own columns.
                            If monthErrorCatch Then
                                rowError("MENSAJE") += "Monto invalido en los meses visibles,"
                            End If

                            ' A line with any failure goes only to dtError and never to both
                            ' tables, so PrepareNew can stop before anything is staged.
                            If insertedHeadersError Then
                                dtError.Rows.Add(rowError)
                            Else
                                dtt.Rows.Add(row)
                            End If

                        End If
                        index += 1
                    End While
                    reader.Close()
                    Return dtt
                End If
            Catch ex As Exception
                ' Errors are rethrown with a GetDataToTXt prefix, which PrepareNew's catch places
                ' in its ERROR event.
                Throw New Exception(String.Format("GetDataToTXt:  {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Excel entry point. When Data is Nothing, the workbook at Path is loaded and its
        ''' structure checked; otherwise the given table is staged as it is, with no structure
        ''' checks. Either way the staging table is replaced through InsertAcumMaxivo, validated
        ''' with ValidaData(ByRFC), and the validation table is sent with FINISHED. Any exception
        ''' becomes a single ERROR event instead of propagating.
        ''' </summary>
        Sub Prepare(ByVal CallBack As CLS_BackgroundCallBack, ByVal Path As String, ByVal ByRFC As Boolean, ByVal Data As DataTable)
            Dim rowIndex As Integer
            Try

                If Data Is Nothing Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Cargando Excel", .MssgDet = "Este proceso puede demorar varios minutos."})
                    Dim ds As DataSet = GetDataToExcel(Path)
                    Dim configBAL As New CLS_InvertConfig_BAL()
                    ' ClavesAT decides whether the sheet must carry a CLAVE_SAT column.
                    Dim config As CLS_InvertConfig_INFO = configBAL.GetConfig()
                    ' Only the first sheet is read, whatever its name.
                    Data = ds.Tables(0)

                    Dim columnsREquired As String()

                    ' With ClavesAT the sheet must have exactly 19 columns, and without it exactly
                    ' 18. Extra columns are therefore rejected even when every required name is
                    ' present.
                    If config.ClavesAT Then
                        columnsREquired = {"CLAVE_TRABAJADOR", "CLAVE_SAT", "RFC_TRABAJADOR", "EMPRESA", "ANIO", "CLAVE_CONCEPTO", "TIPO", "ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}

                        If Data.Columns.Count <> 19 Then
                            Throw New Exception("La estructura de la hoja no es correcta")
                        End If
                    Else
                        columnsREquired = {"CLAVE_TRABAJADOR", "RFC_TRABAJADOR", "EMPRESA", "ANIO", "CLAVE_CONCEPTO", "TIPO", "ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}

                        If Data.Columns.Count <> 18 Then
                            Throw New Exception("La estructura de la hoja no es correcta")
                        End If
                    End If
                    ' Once the count matches, every required header must also be present, and the
                    ' first missing name is reported.
                    For Each column As String In columnsREquired
                        If Not Data.Columns.Contains(column) Then
                            Throw New Exception("La estructura de la hoja no es correcta: Columna " & column)
                        End If
                    Next
                    ' Keeps only rows whose worker key is not empty. CopyToDataTable throws when
                    ' no row matches, so a sheet with no workers ends in an ERROR event.
                    Data = Data.Select(String.Format("[{0}] <> ''", "CLAVE_TRABAJADOR")).CopyToDataTable
                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Validando registros", .MssgDet = "Este proceso puede demorar varios minutos."})
                End If
                ' Truncates the staging book and loads Data into it. The returned value is the
                ' last row index processed and appears in the ERROR message.
                rowIndex = InsertAcumMaxivo(CallBack, Data)

                Dim DTVALIDA As DataTable
                DTVALIDA = ValidaData(ByRFC)
                ' On success the validation table from the data layer is the only result handed
                ' back.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .TableValue = DTVALIDA, .MssgDet = "Preparación terminada"})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("Error el Recorrido {0}:{1}", rowIndex, ex.Message)})
            End Try
        End Sub

        ''' <summary>
        ''' Text-file counterpart of Prepare: reads Path with GetDataToTXt and, when dtError holds
        ''' any row, fires TXTERROR with that table and returns without touching the staging table.
        ''' Otherwise it follows Prepare's path: structure check, empty-worker filter,
        ''' InsertAcumMaxivo, ValidaData and FINISHED.
        ''' </summary>
        Sub PrepareNew(ByVal CallBack As CLS_BackgroundCallBack, ByVal Path As String, ByVal ByRFC As Boolean, ByVal Data As DataTable)
            Dim rowIndex As Integer
            Try

                If Data Is Nothing Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Cargando Excel", .MssgDet = "Este proceso puede demorar varios minutos."})
                    Dim configBAL As New CLS_InvertConfig_BAL()
                    Dim config As CLS_InvertConfig_INFO = configBAL.GetConfig()
                    Data = Me.GetDataToTXt(Path)
                    ' dtError also holds rows from any earlier call on this instance, since
                    ' nothing in this method clears it.
                    If dtError.Rows.Count > 0 Then
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "TXTERROR", .TableValue = dtError, .MssgDet = "Error en los registros. Verifique los siguientes regristros"})
                        Exit Sub
                    End If
                    Dim columnsREquired As String()


                    ' The parsed text table always has 19 columns including CLAVE_SAT, so both
                    ' branches require 19; ClavesAT only changes which names are checked below.
                    If config.ClavesAT Then
                        columnsREquired = {"CLAVE_TRABAJADOR", "CLAVE_SAT", "RFC_TRABAJADOR", "EMPRESA", "ANIO", "CLAVE_CONCEPTO", "TIPO", "ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}

                        If Data.Columns.Count <> 19 Then
                            Throw New Exception("La estructura de la hoja no es correcta")
                        End If
                    Else
                        columnsREquired = {"CLAVE_TRABAJADOR", "RFC_TRABAJADOR", "EMPRESA", "ANIO", "CLAVE_CONCEPTO", "TIPO", "ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}

                        If Data.Columns.Count <> 19 Then
                            Throw New Exception("La estructura de la hoja no es correcta")
                        End If
                    End If


                    For Each column As String In columnsREquired
                        If Not Data.Columns.Contains(column) Then
                            Throw New Exception("La estructura de la hoja no es correcta: Columna " & column)
                        End If
                    Next

                    ' Same filter as Prepare. If no line had 21 fields, no rows remain and
                    ' CopyToDataTable throws, which becomes an ERROR event.
                    Data = Data.Select(String.Format("[{0}] <> ''", "CLAVE_TRABAJADOR")).CopyToDataTable
                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Validando registros", .MssgDet = "Este proceso puede demorar varios minutos."})
                End If
                rowIndex = InsertAcumMaxivo(CallBack, Data)

                Dim DTVALIDA As DataTable
                DTVALIDA = ValidaData(ByRFC)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .TableValue = DTVALIDA, .MssgDet = "Preparación terminada"})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("Error el Recorrido {0}:{1}", rowIndex, ex.Message)})
            End Try
        End Sub

        ''' <summary>
        ''' Empties the staging book, then turns each input row with at least one key field into a
        ''' row with trimmed, upper-cased keys and twelve monthly amounts, plus a companion row of
        ''' the opposite type when lastRowAdded counts a month for it. Rows are buffered in the
        ''' book's DataTable and written with InsertBook every 2000 rows and once more at the end.
        ''' Any failure, such as an amount ConvertValue cannot parse, aborts the load after earlier
        ''' batches have already been written.
        ''' </summary>
        Function InsertAcumMaxivo(ByVal CallBack As CLS_BackgroundCallBack, ByVal Data As DataTable) As Integer
            Try
                Dim rowIndex As Integer = 0
                ' Staging is cleared before any row is converted, so a load that fails partway
                ' leaves only the batches written so far.
                TruncateBookAcum()

                Dim structBAL As New CLS_StructureBook_BAL
                Dim configBAL As New CLS_InvertConfig_BAL
                Dim config As CLS_InvertConfig_INFO = configBAL.GetConfig()
                Dim books As New List(Of CLS_StructureBook_BAL)
                ' The list holds only this book, and InsertBook is given the whole list, so each
                ' flush sends the rows buffered in this one book.
                books.Add(New CLS_StructureBook_BAL("TrabAcumuladosNomina", 1))
                Dim BookAcum As CLS_StructureBook_BAL = books.Find(Function(item) item.BookName = "TrabAcumuladosNomina")
                Dim rowAcum, rowCopy As DataRow
                Dim lastRowAdded As Integer = 0
                Dim value As Decimal = 0D
                Dim tipoCPercen As String = String.Empty
                Dim clavecncepto As String = String.Empty
                For index As Integer = 0 To Data.Rows.Count - 1
                    rowIndex = index
                    ' One PROCESS event per input row, carrying its 1-based position.
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROCESS", .IntValue = index + 1})
                    ' A row is staged when any of worker key, RFC, company, concept or year is
                    ' non-blank. A row with all five blank is skipped after its PROCESS event.
                    If Not String.IsNullOrWhiteSpace(Data.Rows(index)("CLAVE_TRABAJADOR")) OrElse Not String.IsNullOrWhiteSpace(Data.Rows(index)("RFC_TRABAJADOR")) OrElse Not String.IsNullOrWhiteSpace(Data.Rows(index)("EMPRESA")) OrElse Not String.IsNullOrWhiteSpace(Data.Rows(index)("CLAVE_CONCEPTO")) OrElse Not String.IsNullOrWhiteSpace(Data.Rows(index)("ANIO")) Then
                        lastRowAdded = 0
                        rowAcum = BookAcum.Data.NewRow
                        rowCopy = BookAcum.Data.NewRow
                        ' Without a TIPO column every row is typed "N", which is not "C", so it
                        ' would also get a companion row typed "P".
                        If Data.Columns.Contains("TIPO") Then
                            rowAcum("TIPO") = Data.Rows(index)("TIPO").ToString.Trim.ToUpper
                        Else

                            rowAcum("TIPO") = "N"
                        End If
                        tipoCPercen = rowAcum("TIPO")
                        clavecncepto = String.Empty
                        clavecncepto = Data.Rows(index)("CLAVE_CONCEPTO").ToString.Trim

                        ' Two-character concept keys are left-padded with zeros to width 3; for
                        ' example "15" becomes "015". One-character keys such as "5" and keys of
                        ' three or more characters pass unchanged.
                        If clavecncepto.ToString.Trim.Length = 2 Then
                            clavecncepto = clavecncepto.Trim.PadLeft("3", "0")
                        End If
                        rowAcum("CLAVE_TRABAJADOR") = Data.Rows(index)("CLAVE_TRABAJADOR").ToString.Trim.ToUpper
                        ' Keys are trimmed and upper-cased, so " abc " and "ABC" stage as the same
                        ' worker key.
                        rowAcum("RFC_TRABAJADOR") = Data.Rows(index)("RFC_TRABAJADOR").ToString.Trim.ToUpper
                        ' CLAVE_SAT is copied only when ClavesAT is on and the column exists;
                        ' otherwise it is left unset in the staged row.
                        If config.ClavesAT AndAlso Data.Columns.Contains("CLAVE_SAT") Then
                            rowAcum("CLAVE_SAT") = Data.Rows(index)("CLAVE_SAT").ToString.Trim.ToUpper
                        End If
                        rowAcum("EMPRESA") = Data.Rows(index)("EMPRESA").ToString.Trim.ToUpper
                        rowAcum("ANIO") = Data.Rows(index)("ANIO").ToString.Trim.ToUpper
                        rowAcum("CLAVE_CONCEPTO") = clavecncepto

                        ' Every month starts at zero so that no month is left null in the staged
                        ' row.
                        rowAcum("ENERO") = 0
                        rowAcum("FEBRERO") = 0
                        rowAcum("MARZO") = 0
                        rowAcum("ABRIL") = 0
                        rowAcum("MAYO") = 0
                        rowAcum("JUNIO") = 0
                        rowAcum("JULIO") = 0
                        rowAcum("AGOSTO") = 0
                        rowAcum("SEPTIEMBRE") = 0
                        rowAcum("OCTUBRE") = 0
                        rowAcum("NOVIEMBRE") = 0
                        rowAcum("DICIEMBRE") = 0
                        ' Type "C" rows never get a companion. For other types the companion takes
                        ' the opposite type: "P" becomes "D" and every other type becomes "P",
                        ' except concept "51A" with type "O", which keeps "O".
                        If Not tipoCPercen.Equals("C") Then
                            rowCopy("TIPO") = IIf(tipoCPercen.Equals("P"), "D", "P")
                            ' This test uses the raw concept and type from Data, not the padded
                            ' key, and And evaluates both sides.
                            If Data.Rows(index)("CLAVE_CONCEPTO").ToString.Trim.ToUpper.Equals("51A") And Data.Rows(index)("TIPO").ToString.Trim.ToUpper.Equals("O") Then
                                rowCopy("TIPO") = "O"
                            End If
                            ' The companion shares every key of the main row, including the padded
                            ' concept, and starts with every month at zero.
                            rowCopy("CLAVE_TRABAJADOR") = Data.Rows(index)("CLAVE_TRABAJADOR").ToString.Trim.ToUpper
                            rowCopy("RFC_TRABAJADOR") = Data.Rows(index)("RFC_TRABAJADOR").ToString.Trim.ToUpper
                            rowCopy("EMPRESA") = Data.Rows(index)("EMPRESA").ToString.Trim.ToUpper

                            If config.ClavesAT AndAlso Data.Columns.Contains("CLAVE_SAT") Then
                                rowCopy("CLAVE_SAT") = Data.Rows(index)("CLAVE_SAT").ToString.Trim.ToUpper
                            End If
                            rowCopy("ANIO") = Data.Rows(index)("ANIO").ToString.Trim.ToUpper
                            rowCopy("CLAVE_CONCEPTO") = clavecncepto

                            rowCopy("ENERO") = 0
                            rowCopy("FEBRERO") = 0
                            rowCopy("MARZO") = 0
                            rowCopy("ABRIL") = 0
                            rowCopy("MAYO") = 0
                            rowCopy("JUNIO") = 0
                            rowCopy("JULIO") = 0
                            rowCopy("AGOSTO") = 0
                            rowCopy("SEPTIEMBRE") = 0
                            rowCopy("OCTUBRE") = 0
                            rowCopy("NOVIEMBRE") = 0
                            rowCopy("DICIEMBRE") = 0
                        End If


                        ' For non-C types the amount goes into the main row as its absolute value;
                        ' for example, -150.256 rounds to -150.26 and is stored as 150.26 in
                        ' ENERO. lastRowAdded is increased only in the branch that writes a month
                        ' into the companion row.
                        value = ConvertValue((Data.Rows(index)("ENERO")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If

                            If value < 0 Then
                                lastRowAdded += 1
                                rowCopy("ENERO") = value * -1

                            Else
                                rowAcum("ENERO") = value
                            End If
                        Else
                            ' For type "C", January is kept positive: the signed value is written
                            ' first and then overwritten with its absolute value when negative.
                            rowAcum("ENERO") = value
                            If value < 0 Then
                                rowAcum("ENERO") = value * -1
                            End If
                        End If


                        value = ConvertValue((Data.Rows(index)("FEBRERO")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                lastRowAdded += 1
                                rowCopy("FEBRERO") = value * -1
                            Else
                                rowAcum("FEBRERO") = value
                            End If
                        Else
                            rowAcum("FEBRERO") = value
                            If value < 0 Then
                                rowAcum("FEBRERO") = value * -1
                            End If
                        End If

                        value = ConvertValue((Data.Rows(index)("MARZO")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                lastRowAdded += 1
                                rowCopy("MARZO") = value * -1
                            Else
                                rowAcum("MARZO") = value
                            End If
                        Else
                            ' March for type "C" follows the same rule, storing the absolute
                            ' value.
                            If value < 0 Then
                                rowAcum("MARZO") = value * -1
                            Else
                                rowAcum("MARZO") = value
                            End If

                        End If

                        value = ConvertValue((Data.Rows(index)("ABRIL")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                rowCopy("ABRIL") = value * -1
                                lastRowAdded += 1
                            Else
                                rowAcum("ABRIL") = value
                            End If
                        Else
                            rowAcum("ABRIL") = value
                        End If

                        value = ConvertValue((Data.Rows(index)("MAYO")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                rowCopy("MAYO") = value * -1
                                lastRowAdded += 1
                            Else
                                rowAcum("MAYO") = value
                            End If
                        Else
                            rowAcum("MAYO") = value
                        End If

                        value = ConvertValue((Data.Rows(index)("JUNIO")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                rowCopy("JUNIO") = value * -1
                                lastRowAdded += 1
                            Else
                                rowAcum("JUNIO") = value
                            End If
                        Else
                            rowAcum("JUNIO") = value
                        End If


                        value = ConvertValue((Data.Rows(index)("JULIO")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                rowCopy("JULIO") = value * -1
                                lastRowAdded += 1
                            Else
                                rowAcum("JULIO") = value
                            End If
                        Else
                            rowAcum("JULIO") = value
                        End If


                        value = ConvertValue((Data.Rows(index)("AGOSTO")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                rowCopy("AGOSTO") = value * -1
                                lastRowAdded += 1
                            Else
                                rowAcum("AGOSTO") = value
                            End If
                        Else
                            rowAcum("AGOSTO") = value
                        End If

                        value = ConvertValue((Data.Rows(index)("SEPTIEMBRE")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                rowCopy("SEPTIEMBRE") = value * -1
                                lastRowAdded += 1
                            Else
                                rowAcum("SEPTIEMBRE") = value
                            End If
                        Else
                            rowAcum("SEPTIEMBRE") = value
                        End If


                        value = ConvertValue((Data.Rows(index)("OCTUBRE")))
                        If tipoCPercen = "D" Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                rowCopy("OCTUBRE") = value * -1
                                lastRowAdded += 1
                            Else
                                rowAcum("OCTUBRE") = value
                            End If
                        Else
                            rowAcum("OCTUBRE") = value
                        End If

                        value = ConvertValue((Data.Rows(index)("NOVIEMBRE")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                rowCopy("NOVIEMBRE") = value * -1
                                lastRowAdded += 1
                            Else
                                rowAcum("NOVIEMBRE") = value
                            End If
                        Else
                            rowAcum("NOVIEMBRE") = value
                        End If

                        value = ConvertValue((Data.Rows(index)("DICIEMBRE")))
                        If Not tipoCPercen.Equals("C") Then
                            If value < 0 Then
                                value = value * -1
                            End If
                            If value < 0 Then
                                rowCopy("DICIEMBRE") = value * -1
                                lastRowAdded += 1
                            Else
                                rowAcum("DICIEMBRE") = value
                            End If
                        Else
                            rowAcum("DICIEMBRE") = value
                        End If
                        ' The main row is always added; the companion is added only when
                        ' lastRowAdded shows at least one month was written to it.
                        BookAcum.AddRow(rowAcum)
                        If lastRowAdded > 0 Then
                            BookAcum.AddRow(rowCopy)
                        End If
                        ' Writes the buffer once it holds 2000 rows and clears it so the next
                        ' batch starts empty. The Find returns the same single book from the list.
                        If BookAcum.Data.Rows.Count = 2000 Then
                            structBAL.InsertBook(books)
                            BookAcum = books.Find(Function(it) it.BookName = "TrabAcumuladosNomina")
                            BookAcum.Data.Clear()
                        End If
                    End If
                Next
                ' Writes the rows left after the last full batch. With no staged rows the book is
                ' empty when InsertBook is called.
                structBAL.InsertBook(books)

                ' The last index visited, which is 0 for an empty table.
                Return rowIndex
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Runs one stored procedure on the staged rows and reads its result from column Res of the
        ''' first row: "1" means success, and any other text is returned as the error. CancelAcum
        ''' takes priority over ByRFC when choosing the procedure. The CallBack property must be set
        ''' before calling.
        ''' </summary>
        Sub ExectStoredMigration(ByVal ByRFC As Boolean, ByVal CancelAcum As Boolean)
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Importando Acumulados Nomina", .MssgDet = "Este proceso puede demorar varios minutos."})
                Dim dt As DataTable
                If Not CancelAcum Then
                    If ByRFC Then
                        dt = SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTACUMULADOSNOMINA", Nothing, CONFIG.SystemConnectionString, 9999)
                    Else
                        dt = SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTACUMULADOSNOMINASINRFC", Nothing, CONFIG.SystemConnectionString, 9999)
                    End If
                Else
                    dt = SqlHelper.GetTableFromStoredProcedure("usp_RPT_CANCELTRABACUM", Nothing, CONFIG.SystemConnectionString, 9999)
                End If
                ' An empty result table makes this read throw, which is reported as ERRORIMPORT.
                Dim result As String = dt.Rows(0)("Res")
                If result.Equals("1") Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .TableValue = Nothing})
                    ' Staging is cleared only on success and only after FINISHED has been raised;
                    ' on failure the staged rows remain.
                    TruncateBookAcum()
                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = result})
                End If
            Catch ex As Exception
                ' Exceptions, including those from SqlHelper, use the same ERRORIMPORT step as a
                ' result other than "1", so the caller handles both the same way.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = ex.Message})

            End Try
        End Sub

        ''' <summary>
        ''' Same flow as ExectStoredMigration but with a single procedure that receives the caller's
        ''' params table unchanged.
        ''' </summary>
        Sub ExectStoredMigrationbyMonth(ByVal params As Hashtable)
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Importando Acumulados Nomina", .MssgDet = "Este proceso puede demorar varios minutos."})
                Dim dt As DataTable = SqlHelper.GetTableFromStoredProcedure("SP_PROCESSMIGRATENOMINA_BYMONTH", params, CONFIG.SystemConnectionString, 9999)
                Dim result As String = dt.Rows(0)("Res")
                If result.Equals("1") Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .TableValue = Nothing})
                    TruncateBookAcum()
                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = result})
                End If
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = ex.Message})
            End Try
        End Sub

        ''' <summary>
        ''' Clears the staging rows through the data layer. It runs before each load and after each
        ''' successful procedure run.
        ''' </summary>
        Sub TruncateBookAcum()
            Try
                ImportNominaDal.TrucateBooksAcumuladosNOMINA()
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' No Try here, so data-layer exceptions reach the caller with their original type.
        ''' </summary>
        Sub LimpiarAcumuladosNomina()
            ImportNominaDal.LimpiarAcumuladosNomina()
        End Sub

        ''' <summary>
        ''' Asks the data layer to validate the staged rows, with or without RFC. The returned table
        ''' is what Prepare and PrepareNew send with FINISHED.
        ''' </summary>
        Function ValidaData(ByVal ByRFc As Boolean) As DataTable
            Try
                Return ImportNominaDal.ValidaAcumuladosNomina(ByRFc)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns True when the first row's Res is "1" and throws an exception carrying the Res
        ''' text otherwise. With no rows it falls through and returns False, the default for a
        ''' Boolean function.
        ''' </summary>
        Function SustituirAcum() As Boolean
            Try
                Dim dt As DataTable = ImportNominaDal.GetValidaRevertAcum()
                If dt.Rows.Count > 0 Then
                    If dt.Rows(0)("Res").ToString.Equals("1") Then
                        Return True
                    Else
                        Throw New Exception(dt.Rows(0)("Res").ToString)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' By-month form of SustituirAcum that passes params to the data layer and reads Res the
        ''' same way, including the False result when no rows come back.
        ''' </summary>
        Function SustituirAcumByMonth(ByVal params As Hashtable) As Boolean
            Try
                Dim dt As DataTable = ImportNominaDal.GetValidaRevertAcumByMonth(params)
                If dt.Rows.Count > 0 Then
                    If dt.Rows(0)("Res").ToString.Equals("1") Then
                        Return True
                    Else
                        Throw New Exception(dt.Rows(0)("Res").ToString)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the data layer's year table as it is; failures are rethrown with their message.
        ''' </summary>
        Function GetYears() As DataTable
            Try
                Return ImportNominaDal.GetYears()
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the data layer's month table as it is; failures are rethrown with their message.
        ''' </summary>
        Function GetMonths() As DataTable
            Try
                Return ImportNominaDal.GetMonths()
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

    End Class
End Namespace
