' Maps the "recursos necesarios 2" book to and from CLS_RecursosNecesarios2Info. A record is one
' header row keyed by num_doc plus any number of detail rows that share that num_doc.
' GetEntityObject resolves the book's header and detail table names, reads both tables and copies
' their columns into the entity. Insert and Update turn the entity back into column/value/type
' lists, using the same column names that GetEntityObject reads, and pass them to the book's
' insert or update routine. Every method uses the global system connection string and rethrows
' failures with the class and method name prefixed.
Imports LORVAVEX.Espirit.EntityObjects
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    ''' <summary>
    ''' Clase de acceso a datos (DAL) de Recursos Necesarios 2.
    ''' </summary>
    Public Class CLS_RecursosNecesarios2DAL

        ''' <summary>
        ''' BookName is the key passed to the table-name lookups and to InsertinBook/UpdateinBook.
        ''' Changing it points all three methods at a different book.
        ''' </summary>
        Public Const BookName As String = "recursos necesarios 2"
        Public Const SubSetName As String = "SubSet-recursos necesarios 2"
        Public Const HeaderTableName As String = "dbENC34"
        Public Const DetailTableName As String = "dbDET34"

        ''' <summary>
        ''' If no header row matches Id, a new entity with default values is returned, not Nothing.
        ''' A missing record therefore cannot be detected by testing for Nothing.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Int32) As CLS_RecursosNecesarios2Info

            Dim HeaderTable As String
            Dim DetailTable As String
            Dim dt As DataTable

            Try

                'Obtener los nombres de las tablas por medio del DAL del Book
                HeaderTable = GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                DetailTable = GetDetailTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                'Llenar el encabezado
                dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim Info As CLS_RecursosNecesarios2Info = New CLS_RecursosNecesarios2Info

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Null header columns fall back to an empty string for Id and Costos and to 0
                    ' for the four numeric fields.
                    Info.Id = IIf(IsDBNull(dt.Rows(0).Item("num_doc")), "", dt.Rows(0).Item("num_doc"))
                    Info.Costos = IIf(IsDBNull(dt.Rows(0).Item("txt439")), "", dt.Rows(0).Item("txt439"))
                    Info.Instructor = IIf(IsDBNull(dt.Rows(0).Item("num227")), 0, dt.Rows(0).Item("num227"))
                    Info.Recursos = IIf(IsDBNull(dt.Rows(0).Item("num228")), 0, dt.Rows(0).Item("num228"))
                    Info.Total = IIf(IsDBNull(dt.Rows(0).Item("num229")), 0, dt.Rows(0).Item("num229"))
                    Info.PorPersona = IIf(IsDBNull(dt.Rows(0).Item("num230")), 0, dt.Rows(0).Item("num230"))
                End If
                'Llenar el detalle
                dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTable, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim Detalle As New List(Of CLS_RecursosNecesarios2DETInfo)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Each row becomes one detail entity, appended to Info.Detalle in the order
                    ' the query returns. No ORDER BY is given, so this code does not fix that
                    ' order.
                    For Each Row As DataRow In dt.Rows
                        Dim DetInfo As New CLS_RecursosNecesarios2DETInfo
                        DetInfo.Nombre = IIf(IsDBNull(Row.Item("txt43")), 0, Row.Item("txt43"))
                        DetInfo.Nota = IIf(IsDBNull(Row.Item("txt441")), 0, Row.Item("txt441"))
                        ' In the detail table this column is kept as num229. In the header the
                        ' same column name holds Total.
                        DetInfo.num229 = IIf(IsDBNull(Row.Item("num229")), 0, Row.Item("num229"))
                        DetInfo.Costo = IIf(IsDBNull(Row.Item("num232")), 0, Row.Item("num232"))

                        Info.Detalle.Add(DetInfo)
                    Next
                End If

                Return Info

            Catch ex As Exception
                Dim message As String = String.Format("CLS_RecursosNecesarios2DAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try

        End Function

        ''' <summary>
        ''' Builds the header field list and one field list per detail item, then returns
        ''' InsertinBook's Int32 result unchanged. The entity's Id is not part of the header list.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_RecursosNecesarios2Info) As Int32

            Try
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Cursos Capacitacion 2.")

                'Inicializar arreglos
                Dim header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                Dim Detalle As List(Of List(Of CLS_FieldValues))
                Dim row As List(Of CLS_FieldValues)

                'Llenar Encabezado del registro
                With EntityObject
                    ' Each column name and FieldType must match the names GetEntityObject reads,
                    ' or a save-then-load round trip loses that value.
                    header.Add(New CLS_FieldValues("txt439", .Costos, FieldType.Text))
                    header.Add(New CLS_FieldValues("num227", .Instructor, FieldType.Numeric))
                    header.Add(New CLS_FieldValues("num228", .Recursos, FieldType.Numeric))
                    header.Add(New CLS_FieldValues("num229", .Total, FieldType.Numeric))
                    header.Add(New CLS_FieldValues("num230", .PorPersona, FieldType.Numeric))
                End With

                'Llenar detalle del registro
                Detalle = New List(Of List(Of CLS_FieldValues))
                ' Example: an entity with three Detalle items gives three inner lists of four
                ' fields each. An empty Detalle sends an empty outer list.
                For Each det In EntityObject.Detalle
                    row = New List(Of CLS_FieldValues)
                    With det
                        row.Add(New CLS_FieldValues("txt43", .Nombre, FieldType.Text))
                        row.Add(New CLS_FieldValues("txt441", .Nota, FieldType.Text))
                        row.Add(New CLS_FieldValues("num229", .num229, FieldType.Numeric))
                        row.Add(New CLS_FieldValues("num232", .Costo, FieldType.Numeric))
                    End With
                    Detalle.Add(row)
                Next
                Return InsertinBook(BookName, header, Detalle, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Catch ex As Exception
                Dim message As String = String.Format("CLS_RecursosNecesarios2DAL.Insert: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try

        End Function

        ''' <summary>
        ''' Builds the same field lists as Insert and also passes the entity's Id to UpdateinBook as
        ''' the document to change. The result is returned unchanged.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_RecursosNecesarios2Info) As Int32

            Try
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Recursos Necesarios 2.")

                With EntityObject
                    'Inicializar arreglos
                    Dim header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    Dim Detalle As List(Of List(Of CLS_FieldValues))
                    Dim row As List(Of CLS_FieldValues)

                    'Llenar Encabezado del registro
                    header.Add(New CLS_FieldValues("txt439", .Costos, FieldType.Text))
                    header.Add(New CLS_FieldValues("num227", .Instructor, FieldType.Numeric))
                    header.Add(New CLS_FieldValues("num228", .Recursos, FieldType.Numeric))
                    header.Add(New CLS_FieldValues("num229", .Total, FieldType.Numeric))
                    header.Add(New CLS_FieldValues("num230", .PorPersona, FieldType.Numeric))

                    'Llenar detalle del registro
                    Detalle = New List(Of List(Of CLS_FieldValues))
                    ' Detail lists are rebuilt in full from the entity on each call. They carry no
                    ' per-row key, only column values.
                    For Each det In EntityObject.Detalle
                        row = New List(Of CLS_FieldValues)
                        With det
                            row.Add(New CLS_FieldValues("txt43", .Nombre, FieldType.Text))
                            row.Add(New CLS_FieldValues("txt441", .Nota, FieldType.Text))
                            row.Add(New CLS_FieldValues("num229", .num229, FieldType.Numeric))
                            row.Add(New CLS_FieldValues("num232", .Costo, FieldType.Numeric))
                        End With
                        Detalle.Add(row)
                    Next

                    Return UpdateinBook(BookName, header, Detalle, .Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End With
            Catch ex As Exception
                ' The message gets the class and method name as a prefix and is written to the
                ' console before the rethrow. The caller's exception text therefore starts with
                ' "CLS_RecursosNecesarios2DAL.Update: ".
                Dim message As String = String.Format("CLS_RecursosNecesarios2DAL.Update: {0}", ex.Message)
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try

        End Function

    End Class
End Namespace
