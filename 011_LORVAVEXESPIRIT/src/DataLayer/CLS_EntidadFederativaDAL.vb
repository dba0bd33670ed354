' Reads and writes the "Entidad Federativa" book as a CLS_EntidadFederativaInfo object; the book
' is handled as a header record only, with no detail rows. GetEntityObject resolves the header
' table name from the book name and copies the row whose num_doc equals the id into the object,
' one column per property. Insert and Update build a single list of named, typed header fields and
' pass Nothing as the detail to InsertinBook or UpdateinBook. All three methods use the configured
' system connection string, and each prints any exception to the console before rethrowing it as a
' new Exception with a prefixed message.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.EntityObjects

Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer

#End Region

Namespace DataLayer
    Public Class CLS_EntidadFederativaDAL

#Region "-Libro-"

        ''' <summary>
        ''' BookName is what the eBOOK calls receive; the header table name is resolved from it at
        ''' run time.
        ''' </summary>
        Public Const BookName As String = "Entidad Federativa"
        Public Const SubSetName As String = "SubSet-Entidad Federativa"
        Public Const HeaderTableName As String = "dbENC194"
        Public Const DetailTableName As String = "dbDET194"

#End Region

#Region "métodos"
        Public Function GetEntityObject(ByVal Id As Integer) As ESPIRIT.EntityObjects.CLS_EntidadFederativaInfo
            Try

                'Obtenemos los vales de la base de datos
                Dim NombreEncabezado As String = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Only the header table is queried, and only the first matching row is used.
                Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", NombreEncabezado, Id), Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' When no row matches, the object is returned with default values, including Id,
                ' because Id is filled from the row rather than from the argument.
                Dim result As New ESPIRIT.EntityObjects.CLS_EntidadFederativaInfo()
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                    'Datos del encabezado:
                    result.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    result.ClaveEntidad = IIf(IsDBNull(dt.Rows(0)("cve269")), "", dt.Rows(0)("cve269"))
                    result.EntidadFederativa = IIf(IsDBNull(dt.Rows(0)("txt534")), "", dt.Rows(0)("txt534"))
                    result.Codigo = IIf(IsDBNull(dt.Rows(0)("cve270")), "", dt.Rows(0)("cve270"))
                    ' porcentaje is read as stored here and written back through CStr as a
                    ' Currency field in Insert and Update.
                    result.Porcentaje = IIf(IsDBNull(dt.Rows(0)("porcentaje")), "", dt.Rows(0)("porcentaje"))
                    result.Pais = IIf(IsDBNull(dt.Rows(0)("PAIS")), "", dt.Rows(0)("PAIS"))
                    result.PaisSAT = IIf(IsDBNull(dt.Rows(0)("PAIS_SAT")), "", dt.Rows(0)("PAIS_SAT"))
                End If

                '********************************************************

                Return result

            Catch ex As Exception
                Dim Message As String = String.Format("CLS_EntidadFederativaDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        Public Function Insert(ByVal EntityObject As ESPIRIT.EntityObjects.CLS_EntidadFederativaInfo) As Integer
            Try

                'Insertar registro.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de EntidadFederativa.")

                ''Encabezado
                Dim Header As New List(Of CLS_FieldValues)

                'atributos del objeto evento
                With EntityObject

                    ' Column names and field types here must match the columns GetEntityObject
                    ' reads, or stored values would not be read back into the same properties.
                    Header.Add(New CLS_FieldValues("cve269", .ClaveEntidad, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Lookup))
                    Header.Add(New CLS_FieldValues("txt534", .EntidadFederativa, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                    Header.Add(New CLS_FieldValues("cve270", .Codigo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Lookup))
                    Header.Add(New CLS_FieldValues("porcentaje", CStr(.Porcentaje), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Currency))
                    Header.Add(New CLS_FieldValues("PAIS", .Pais, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                    Header.Add(New CLS_FieldValues("PAIS_SAT", .PaisSAT, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                End With

                ' Nothing is passed as the detail argument because this book is stored as a header
                ' only.
                Return CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Header, Nothing, Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Catch ex As Exception
                Dim Message As String = String.Format("CLS_EntidadFederativaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same header field list as Insert, then passes it to UpdateinBook with
        ''' EntityObject.Id selecting the document to change.
        ''' </summary>
        Public Function Update(ByVal EntityObject As ESPIRIT.EntityObjects.CLS_EntidadFederativaInfo) As Integer
            Try

                'Actualizar registro.
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de EntidadFederativa.")

                ''Encabezado
                Dim Header As New List(Of CLS_FieldValues)

                'atributos del objeto evento
                With EntityObject

                    Header.Add(New CLS_FieldValues("cve269", .ClaveEntidad, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Lookup))
                    Header.Add(New CLS_FieldValues("txt534", .EntidadFederativa, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                    Header.Add(New CLS_FieldValues("cve270", .Codigo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Lookup))
                    Header.Add(New CLS_FieldValues("porcentaje", CStr(.Porcentaje), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Currency))
                    Header.Add(New CLS_FieldValues("PAIS", .Pais, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                    Header.Add(New CLS_FieldValues("PAIS_SAT", .PaisSAT, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String))
                End With

                ' The integer UpdateinBook returns is passed back to the caller unchanged.
                Return CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, Header, Nothing, EntityObject.Id, Global.LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Catch ex As Exception
                Dim Message As String = String.Format("CLS_EntidadFederativaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

#End Region
    End Class
End Namespace
