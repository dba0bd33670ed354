' Reads and writes the "dias inhabiles" book, a header record plus a list of detail rows, as a
' CLS_DiasInhabilesInfo object whose Detalle list holds the detail entries. GetEntityObject first
' resolves the header and detail table names from the book name through the eBOOK layer. It then
' reads the header row whose num_doc equals the requested id, followed by every detail row with
' that num_doc. Insert and Update go the other way: they turn the object into one header field
' list plus one field list per detail entry, and pass both to InsertinBook or UpdateinBook. Every
' call uses the configured system connection string, and any failure is printed to the console and
' rethrown as a new Exception carrying the class and method name.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.EntityObjects


Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
#End Region


Namespace DataLayer
    Public Class CLS_DiasInhabilesDAL

#Region "-Libro-"

        ''' <summary>
        ''' BookName is the key handed to every eBOOK call; GetEntityObject resolves the real table
        ''' names from it at run time.
        ''' </summary>
        Public Const BookName As String = "dias inhabiles"
        Public Const SubSetName As String = "SubSet-dias inhabiles"
        Public Const HeaderTableName As String = "dbENC25"
        Public Const DetailTableName As String = "dbDET25"

#End Region

#Region "Metodos"


        Public Function GetEntityObject(ByVal Id As Integer) As ESPIRIT.EntityObjects.CLS_DiasInhabilesInfo
            Try

                'Obtenemos los vales de la base de datos
                Dim NombreEncabezado As String = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Both names are looked up before any query runs, so the header and detail selects
                ' below use whichever tables the book currently maps to.
                Dim NombreDetalle As String = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' The id is formatted straight into the SQL text as a number; only the first
                ' returned row is read below.
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", NombreEncabezado, Id), Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim result As New ESPIRIT.EntityObjects.CLS_DiasInhabilesInfo()
                ' Id comes from the argument, not from the row, so a missing document still
                ' returns an object with the requested Id and empty fields instead of Nothing.
                result.Id = Id
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                    'Datos del encabezado:
                    result.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt31")), "", dt.Rows(0)("txt31"))
                    ' IIf evaluates both branches; a DBNull column yields an empty string,
                    ' otherwise the stored value is converted to the property type on assignment.
                    result.TipoEvento = IIf(IsDBNull(dt.Rows(0)("cve42")), "", dt.Rows(0)("cve42"))
                End If

                '' Detalle

                dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", NombreDetalle, Id), Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim colDet As New List(Of ESPIRIT.EntityObjects.CLS_DiasInhabilesDETInfo)
                Dim Det As ESPIRIT.EntityObjects.CLS_DiasInhabilesDETInfo

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each row As DataRow In dt.Rows
                        Det = New ESPIRIT.EntityObjects.CLS_DiasInhabilesDETInfo
                        ' Unlike the header fields, a DBNull date or key becomes 0 here rather
                        ' than an empty string.
                        Det.Fecha = IIf(IsDBNull(row("fha32")), 0, row("fha32"))
                        Det.Clave = IIf(IsDBNull(row("cve42")), 0, row("cve42"))
                        ' Entries are appended to result.Detalle in whatever order the query
                        ' returns them, since the select has no ORDER BY.
                        result.Detalle.Add(Det)
                    Next
                End If

                '********************************************************

                Return result

            Catch ex As Exception
                ' Failures in the name lookup, either query or the row mapping all land here and
                ' surface to callers only as message text prefixed with the method name.
                Dim Message As String = String.Format("CLS_DiasInhabilesDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        Public Function Insert(ByVal EntityObject As ESPIRIT.EntityObjects.CLS_DiasInhabilesInfo) As Integer
            Try

                'Insertar registro.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Dias Inhabiles.")

                ''Encabezado
                Dim Header As New List(Of CLS_FieldValues)
                Dim Detail As List(Of List(Of CLS_FieldValues))
                Dim Regdet As List(Of CLS_FieldValues)
                ''atributos del objeto evento
                With EntityObject

                    ' Column names and field types must mirror the ones GetEntityObject reads:
                    ' txt31 as String and cve42 as Lookup.
                    Header.Add(New CLS_FieldValues("txt31", .Descripcion, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                    Header.Add(New CLS_FieldValues("cve42", .TipoEvento, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Lookup))

                End With

                Detail = New List(Of List(Of CLS_FieldValues))

                ' Each detail entry becomes its own field list, so Detail holds one inner list per
                ' row; an empty Detalle produces an empty outer list, not Nothing.
                For Each det As EntityObjects.CLS_DiasInhabilesDETInfo In EntityObject.Detalle
                    Regdet = New List(Of CLS_FieldValues)

                    'propiedades del Detalle
                    With det
                        Regdet.Add(New CLS_FieldValues("cve42", .Clave, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Lookup))
                        ' Fecha is sent as text through CStr with the Date field type, leaving the
                        ' eBOOK layer to interpret it as a date.
                        Regdet.Add(New CLS_FieldValues("fha32", CStr(.Fecha), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Date))
                    End With

                    'agrega el renglon al detalle
                    Detail.Add(Regdet)
                Next

                Return CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Header, Detail, Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Catch ex As Exception
                Dim Message As String = String.Format("CLS_DiasInhabilesDAL.Insert: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function



        ''' <summary>
        ''' Builds exactly the same header and detail lists as Insert; the only difference is the
        ''' call to UpdateinBook, which also receives EntityObject.Id to pick the document.
        ''' </summary>
        Public Function Update(ByVal EntityObject As ESPIRIT.EntityObjects.CLS_DiasInhabilesInfo) As Integer
            Try

                'Actualizar registro.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Dias Inhabiles.")

                ''Encabezado
                Dim Header As New List(Of CLS_FieldValues)
                Dim Detail As List(Of List(Of CLS_FieldValues))
                Dim Regdet As List(Of CLS_FieldValues)
                ''atributos del objeto evento
                With EntityObject

                    Header.Add(New CLS_FieldValues("txt31", .Descripcion, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                    Header.Add(New CLS_FieldValues("cve42", .TipoEvento, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Lookup))

                End With

                Detail = New List(Of List(Of CLS_FieldValues))

                For Each det As EntityObjects.CLS_DiasInhabilesDETInfo In EntityObject.Detalle
                    Regdet = New List(Of CLS_FieldValues)

                    'propiedades del Detalle
                    With det
                        Regdet.Add(New CLS_FieldValues("cve42", .Clave, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Lookup))
                        Regdet.Add(New CLS_FieldValues("fha32", CStr(.Fecha), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Date))
                    End With

                    'agrega el renglon al detalle
                    Detail.Add(Regdet)
                Next

                ' The integer UpdateinBook returns is handed back to the caller unchanged.
                Return CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, Header, Detail, EntityObject.Id, Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Catch ex As Exception
                Dim Message As String = String.Format("CLS_DiasInhabilesDAL.Update: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

#End Region

    End Class
End Namespace
