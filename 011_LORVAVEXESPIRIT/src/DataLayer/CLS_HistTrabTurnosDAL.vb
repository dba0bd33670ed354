' Reads and writes one worker's shift-history document. The document is a header row holding the
' worker key cve353 and a set of detail rows, each with a start date fha584, an end date fha585
' and a shift key cve354. GetEntityObject resolves the header and detail table names for BookName,
' queries both by document number and builds a CLS_HistTrabTurnosInfo whose Detalle list holds one
' entry per detail row. Insert and Update work the other way: they flatten the entity into one
' field-value list for the header and one list per detail row, then pass both to the book
' functions under the same BookName. All three methods use the global system connection string,
' and each one writes any failure to the console and rethrows it with the class and method name in
' front.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT.BusinessLogicLayer
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer


Namespace DataLayer

    Public Class CLS_HistTrabTurnosDAL
        ' --------------------------------------------------------------------------------------------------------------
        Public Const BookName As String = "Hist Trab Turnos"
        Public Const SubSetName As String = "SubSet-Hist Trab Turnos"
        ''' <summary>
        ''' GetEntityObject gets its table names from Functions for BookName, not from these
        ''' constants, so the two names can differ.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC203"
        Public Const DetailTableName As String = "dbDET203"

        ' --------------------------------------------------------------------------------------------------------------
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_HistTrabTurnosInfo
            ' A new entity is returned even when no header row matches Id. Its Id and
            ' ClaveTrabajador then keep their defaults, and the detail query still runs.
            Try
                ' Table names are resolved by book name at run time before any query is built.
                Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' --------------------------------------------------------------------------------------------------------------
                Dim DetailTable As String = Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Id is an Integer, so only digits are formatted into the SQL. For example, Id 42
                ' gives "Select * from <header> where num_doc = 42".
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim c As CLS_HistTrabTurnosInfo
                c = New CLS_HistTrabTurnosInfo
                ' Only row 0 is read, even if more rows match. A DBNull Num_Doc or cve353 is
                ' replaced by an empty string before it is assigned.
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    c.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                    c.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0).Item("cve353")), "", dt.Rows(0).Item("cve353"))
                End If
                ' --------------------------------------------------------------------------------------------------------------
                dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTable, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' The detail query also requires num_doc > 0. An Id of 0 or below therefore never
                ' loads detail rows, even when a header row matched.
                Dim DETList As New List(Of CLS_HistTrabTurnosDETInfo)
                Dim det As CLS_HistTrabTurnosDETInfo
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Rows are appended to c.Detalle in the order the query returns them. A DBNull
                    ' date or shift key becomes 0 rather than an empty string.
                    For Each dr As DataRow In dt.Rows
                        det = New CLS_HistTrabTurnosDETInfo
                        det.FechaInicio = IIf(IsDBNull(dr.Item("fha584")), 0, dr.Item("fha584"))
                        det.FechaFin = IIf(IsDBNull(dr.Item("fha585")), 0, dr.Item("fha585"))
                        det.ClaveTurno = IIf(IsDBNull(dr.Item("cve354")), 0, dr.Item("cve354"))
                        c.Detalle.Add(det)
                    Next
                End If
                Return c
            Catch ex As Exception
                ' The new exception carries only the prefixed message, so the inner exception and
                ' its stack trace are not kept.
                Dim lsMsg As String = String.Format("CLS_HistTrabTurnosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(lsMsg)
                Throw New Exception(lsMsg)
            End Try

        End Function
        ' --------------------------------------------------------------------------------------------------------------
        Public Function Insert(ByVal EntityObject As CLS_HistTrabTurnosInfo) As Integer
            ' -----------------------------------------------------------------------
            Try
                ' A Nothing entity is rejected by a throw, and the Catch below rewraps it. Callers
                ' see the message prefixed with CLS_HistTrabTurnosDAL.Insert.
                If Not EntityObject Is Nothing Then
                    Dim lstFV As List(Of CLS_FieldValues)       ' Un objeto FieldsValues por cada Campo de la Tabla
                    ' -----------------------------------------------------------------------
                    ' Llenar FieldsValues objects con valores Entity Objtect
                    lstFV = New List(Of CLS_FieldValues)

                    ' The header sends only cve353; Id is not sent here.
                    With EntityObject
                        ' Add (FieldName, FieldValue, FieldType)
                        lstFV.Add(New CLS_FieldValues("cve353", .ClaveTrabajador, ModEnums.FieldType.Referencia))
                    End With
                    ' -----------------------------------------------------------------------
                    ' Creates rows' Subsets
                    Dim DetailsList As New List(Of List(Of CLS_FieldValues))
                    Dim LFV As List(Of CLS_FieldValues)
                    ' Each inner list holds three field values in the same column order that
                    ' GetEntityObject reads. An empty Detalle yields an empty outer list, not
                    ' Nothing.
                    For Each EO In EntityObject.Detalle
                        LFV = New List(Of CLS_FieldValues)
                        With EO
                            ' The FieldType tag tells the book functions how to treat each value:
                            ' Fecha for both dates and Referencia for the shift key.
                            LFV.Add(New CLS_FieldValues("fha584", .FechaInicio, ModEnums.FieldType.Fecha))
                            LFV.Add(New CLS_FieldValues("fha585", .FechaFin, ModEnums.FieldType.Fecha))
                            LFV.Add(New CLS_FieldValues("cve354", .ClaveTurno, ModEnums.FieldType.Referencia))
                        End With
                        DetailsList.Add(LFV)
                    Next
                    ' -----------------------------------------------------------------------
                    Return Functions.InsertinBook(BookName,
                                                  fieldsValues:=lstFV,
                                                  DetailnFieldsValues:=DetailsList,
                                                  connectionString:=LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí un parámetro valido para HistTrabTurnos.")
                End If
            Catch ex As Exception
                Dim lsMsg As String = String.Format("CLS_HistTrabTurnosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(lsMsg)
                Throw New Exception(lsMsg)
            End Try
        End Function
        ' --------------------------------------------------------------------------------------------------------------
        Public Function Update(ByVal EntityObject As CLS_HistTrabTurnosInfo) As Integer
            ' -----------------------------------------------------------------------
            Try
                ' A Nothing entity is rejected in the same way as in Insert, with an Update prefix
                ' on the message.
                If Not EntityObject Is Nothing Then
                    Dim lstFV As List(Of CLS_FieldValues)       ' Un objeto FieldsValues por cada Campo de la Tabla
                    ' -----------------------------------------------------------------------
                    With EntityObject
                        ' Llenar FieldsValues objects con valores Entity Objtect
                        lstFV = New List(Of CLS_FieldValues)
                        ' Add (FieldName, FieldValue, FieldType)
                        lstFV.Add(New CLS_FieldValues("cve353", EntityObject.ClaveTrabajador, ModEnums.FieldType.Referencia))

                        ' Creates rows' Subsets
                        Dim DetailsList As New List(Of List(Of CLS_FieldValues))
                        Dim LFV As List(Of CLS_FieldValues)
                        ' Each detail row gets the same three-field layout as in Insert. A change
                        ' to the detail columns must be made here, in Insert and in
                        ' GetEntityObject.
                        For Each EO In EntityObject.Detalle
                            LFV = New List(Of CLS_FieldValues)
                            With EO
                                LFV.Add(New CLS_FieldValues("fha584", .FechaInicio, ModEnums.FieldType.Fecha))
                                LFV.Add(New CLS_FieldValues("fha585", .FechaFin, ModEnums.FieldType.Fecha))
                                LFV.Add(New CLS_FieldValues("cve354", .ClaveTurno, ModEnums.FieldType.Referencia))
                            End With
                            DetailsList.Add(LFV)
                        Next
                        ' reg takes .Id from the enclosing With block, so the entity must carry
                        ' the document number, as GetEntityObject fills it from Num_Doc.
                        Return Functions.UpdateinBook(BookName,
                                                      fieldsValues:=lstFV,
                                                      DetailnFieldsValues:=DetailsList,
                                                      reg:=.Id,
                                                      connectionString:=LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí un parámetro valido para HistTrabTurnos.")
                End If
            Catch ex As Exception
                ' The message is logged and rewrapped exactly as in the other two methods.
                Dim lsMsg As String = String.Format("CLS_HistTrabTurnosDAL.Update: {0}", ex.Message)
                Console.WriteLine(lsMsg)
                Throw New Exception(lsMsg)
            End Try
        End Function
        ' --------------------------------------------------------------------------------------------------------------
    End Class

End Namespace
