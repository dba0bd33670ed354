' Maps the "Registro de Notas" book to and from CLS_RegistroNotasInfo. The header holds a single
' description column, and each detail row holds a date and a text entry, linked to the header by
' num_doc. GetEntityObject resolves the table names from the book name and then reads the header
' and the detail rows. Insert and Update build column/value/type lists with the same column names
' and pass them to the book routines. Every method uses the global system connection string and
' wraps failures with its own name.
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    ''' <summary>
    ''' Clase de acceso a datos (DAL) de RegistroNotas.
    ''' </summary>
    Public Class CLS_RegistroNotasDAL

        ''' <summary>
        ''' BookName is the single key for the table-name lookups and for InsertinBook/UpdateinBook
        ''' calls.
        ''' </summary>
        Public Const BookName As String = "Registro de Notas"
        Public Const SubSetName As String = "SubSet-Registro de Notas"
        Public Const HeaderTableName As String = "dbENC79"
        Public Const DetailTableName As String = "dbDET79"

        ''' <summary>
        ''' A missing header row still yields a new entity with default values, and any matching
        ''' detail rows are added to it.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Int32) As CLS_RegistroNotasInfo

            Dim HeaderTable As String
            Dim DetailTable As String
            Dim dt As DataTable

            Try

                'Obtener los nombres de las tablas por medio del DAL del Book
                HeaderTable = GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                DetailTable = GetDetailTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                'Llenar el encabezado
                dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim Info As CLS_RegistroNotasInfo = New CLS_RegistroNotasInfo

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' The read uses "Num_Doc" while the filter uses num_doc. DataTable column
                    ' lookup falls back to a case-insensitive match, so both name the same column.
                    Info.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                    Info.Descripcion = IIf(IsDBNull(dt.Rows(0).Item("txt158")), "", dt.Rows(0).Item("txt158"))
                End If
                'Llenar el detalle
                dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTable, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim Detalle As New List(Of CLS_RegistroNotasDETInfo)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' One detail entity per returned row, appended to Info.Detalle in query order.
                    ' Null columns fall back to 0 before assignment.
                    For Each Row As DataRow In dt.Rows
                        Dim DetInfo As New CLS_RegistroNotasDETInfo
                        DetInfo.FechaRegistro = IIf(IsDBNull(Row.Item("fha159")), 0, Row.Item("fha159"))
                        DetInfo.Detalle = IIf(IsDBNull(Row.Item("txt160")), 0, Row.Item("txt160"))

                        Info.Detalle.Add(DetInfo)
                    Next
                End If

                Return Info

            Catch ex As Exception
                Dim message As String = String.Format("CLS_RegistroNotasDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try

        End Function

        ''' <summary>
        ''' Returns InsertinBook's Int32 result unchanged. Only Descripcion goes into the header,
        ''' and Id is not sent.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_RegistroNotasInfo) As Int32

            Try
                If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para RegistroNotas.")

                'Inicializar arreglos
                Dim header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                Dim Detalle As List(Of List(Of CLS_FieldValues))
                Dim row As List(Of CLS_FieldValues)

                'Llenar Encabezado del registro
                With EntityObject
                    header.Add(New CLS_FieldValues("txt158", .Descripcion, FieldType.Text))
                End With

                'Llenar detalle del registro
                Detalle = New List(Of List(Of CLS_FieldValues))
                For Each det In EntityObject.Detalle
                    row = New List(Of CLS_FieldValues)
                    With det
                        ' fha159 is sent as FieldType.Fecha and txt160 as Text. These names pair
                        ' with the columns GetEntityObject reads back.
                        row.Add(New CLS_FieldValues("fha159", .FechaRegistro, FieldType.Fecha))
                        row.Add(New CLS_FieldValues("txt160", .Detalle, FieldType.Text))
                    End With
                    Detalle.Add(row)
                Next
                Return InsertinBook(BookName, header, Detalle, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Catch ex As Exception
                Dim message As String = String.Format("CLS_RegistroNotasDAL.Insert: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try

        End Function

        ''' <summary>
        ''' Sends the same lists as Insert plus the entity's Id, which UpdateinBook receives as the
        ''' document to update.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_RegistroNotasInfo) As Int32

            Try
                If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para RegistroNotas.")

                With EntityObject
                    'Inicializar arreglos
                    Dim header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    Dim Detalle As List(Of List(Of CLS_FieldValues))
                    Dim row As List(Of CLS_FieldValues)

                    'Llenar Encabezado del registro
                    header.Add(New CLS_FieldValues("txt158", .Descripcion, FieldType.Text))

                    'Llenar detalle del registro
                    Detalle = New List(Of List(Of CLS_FieldValues))
                    ' Example: two notes in Detalle give two inner lists of two fields each. An
                    ' empty Detalle sends an empty outer list.
                    For Each det In EntityObject.Detalle
                        row = New List(Of CLS_FieldValues)
                        With det
                            row.Add(New CLS_FieldValues("fha159", .FechaRegistro, FieldType.Fecha))
                            row.Add(New CLS_FieldValues("txt160", .Detalle, FieldType.Text))
                        End With
                        Detalle.Add(row)
                    Next

                    Return UpdateinBook(BookName, header, Detalle, .Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End With
            Catch ex As Exception
                ' Only the prefixed message reaches the caller. The original exception's type and
                ' stack trace are not kept.
                Dim message As String = String.Format("CLS_RegistroNotasDAL.Update: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try

        End Function

    End Class
End Namespace
