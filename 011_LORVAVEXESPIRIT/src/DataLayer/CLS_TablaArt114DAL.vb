' Reads and writes one "Tabla Art. 114" record, made of a header row and a list of detail rows, by
' mapping generic book columns to the properties of CLS_TablaArt114Info and
' CLS_TablaArt114DETInfo. GetEntityObject queries the header and detail tables by document number
' and fills a new entity. Insert and Update go the other way: they turn the entity into lists of
' CLS_FieldValues and pass them, with BookName, to the shared Functions helpers. The same
' column-to-property pairs appear in all three methods, so a column added or renamed in one must
' be changed in the other two. Every method wraps its failures the same way.
Imports System.Data.SqlClient
Imports LORVAVEX.CONSOFT.CoreFoundation.Common
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

Public Class CLS_TablaArt114DAL

#Region " Consts "
    ''' <summary>
    ''' BookName is the key handed to Functions for table lookup, inserts and updates; the methods
    ''' below resolve table names at run time instead of reading the two table-name constants.
    ''' </summary>
    Public Const BookName As String = "Tabla Art. 114"
    Public Const SubSetName As String = "SubSet-Tabla Art. 114"
    Public Const HeaderTableName As String = "dbENC64"
    Public Const DetailTableName As String = "dbDET64"
#End Region

    ''' <summary>
    ''' Builds the entity for document Id with two queries; when no header row exists the entity
    ''' keeps its default header values, and matching detail rows are still loaded.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_TablaArt114Info
        Try
            Dim SQL As String
            ' These locals shadow the class constants of the same name, so the queries use
            ' whatever names Functions returns for BookName from the system database.
            Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim DetailTableName As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
            Dim dtTemp As DataTable
            Dim NewEntityInfo As New CLS_TablaArt114Info
            Dim NewDetItemInfo As CLS_TablaArt114DETInfo

            '------------------------------------------------------------------------------
            'Encabezado
            '------------------------------------------------------------------------------
            SQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            dtTemp = Procnasa.DataAccess.SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            ' Only the first header row is read, so extra rows sharing the same num_doc are
            ' ignored; DBNull text columns become "" and DBNull numeric columns become 0.
            If dtTemp IsNot Nothing AndAlso dtTemp.Rows.Count > 0 Then
                NewEntityInfo.Id = IIf(IsDBNull(dtTemp.Rows(0)("Num_Doc")), "", dtTemp.Rows(0)("Num_Doc"))
                NewEntityInfo.Descripcion = IIf(IsDBNull(dtTemp.Rows(0)("txt68")), "", dtTemp.Rows(0)("txt68"))
                NewEntityInfo.Clave = IIf(IsDBNull(dtTemp.Rows(0)("cve75")), "", dtTemp.Rows(0)("cve75"))
                NewEntityInfo.Subsidio = IIf(IsDBNull(dtTemp.Rows(0)("num51")), 0, dtTemp.Rows(0)("num51"))
            End If

            '------------------------------------------------------------------------------
            'Detalle
            '------------------------------------------------------------------------------
            SQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
            ' The num_doc>0 condition means an Id of 0 or less yields no detail rows even when the
            ' header query matched; for example, Id = 0 returns at most a header with an empty
            ' Detalle.
            dtTemp = Procnasa.DataAccess.SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            Dim oList As New List(Of CLS_TablaArt114DETInfo)
            If dtTemp IsNot Nothing AndAlso dtTemp.Rows.Count > 0 Then
                ' Each detail row becomes one item appended to Detalle in the order the query
                ' returns the rows; the query has no ORDER BY, so the database decides that order.
                For Each dr As DataRow In dtTemp.Rows
                    NewDetItemInfo = New CLS_TablaArt114DETInfo
                    ' num137 to num140 map to LimInferior, LimSuperior, CuotaFija and
                    ' PorcExedente, the same pairs that Insert and Update write back, with DBNull
                    ' read as 0.
                    NewDetItemInfo.LimInferior = IIf(IsDBNull(dr("num137")), 0, dr("num137"))
                    NewDetItemInfo.LimSuperior = IIf(IsDBNull(dr("num138")), 0, dr("num138"))
                    NewDetItemInfo.CuotaFija = IIf(IsDBNull(dr("num139")), 0, dr("num139"))
                    NewDetItemInfo.PorcExedente = IIf(IsDBNull(dr("num140")), 0, dr("num140"))
                    NewEntityInfo.Detalle.Add(NewDetItemInfo)
                Next
            End If

            Return NewEntityInfo
        Catch ex As Exception
            ' Any failure in either query or in the mapping is written to the console and rethrown
            ' as a plain Exception whose message is "CLS_TablaArt114DAL.GetEntityObject: "
            ' followed by the original message.
            Dim sMsg As String = String.Format("CLS_TablaArt114DAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function


    ''' <summary>
    ''' Creates a new record: the header goes in as one list of field values and each detail item as
    ''' its own list. The integer from Functions.InsertinBook is returned unchanged, and no Id is
    ''' sent.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_TablaArt114Info) As Integer
        Try
            ' A Nothing entity is rejected before any list is built, so nothing is sent to the
            ' database.
            If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para TablaArt114.")

            '------------------------------------------------------------------------------
            'Insertando Encabezado
            '------------------------------------------------------------------------------            
            Dim oListHeader As New List(Of CLS_FieldValues)
            With EntityObject
                ' FieldType tells the helper how to treat each value: txt68 as text, cve75 as a
                ' key and num51 as a number passed as its CStr string, so a Subsidio of 1500 is
                ' sent as "1500".
                oListHeader.Add(New CLS_FieldValues("txt68", .Descripcion, ModEnums.FieldType.Text))
                oListHeader.Add(New CLS_FieldValues("cve75", .Clave, ModEnums.FieldType.Key))
                oListHeader.Add(New CLS_FieldValues("num51", CStr(.Subsidio), ModEnums.FieldType.Numeric))
            End With

            '------------------------------------------------------------------------------
            'Insertng Details
            '------------------------------------------------------------------------------
            Dim oListDetails As New List(Of List(Of CLS_FieldValues))
            ' Each detail item gets one inner list with the same four columns in the same order;
            ' an empty Detalle sends an empty outer list.
            For Each aDetailitem As CLS_TablaArt114DETInfo In EntityObject.Detalle
                Dim oDetItem As New List(Of CLS_FieldValues)

                With aDetailitem
                    oDetItem.Add(New CLS_FieldValues("num137", CStr(.LimInferior), ModEnums.FieldType.Numeric))
                    oDetItem.Add(New CLS_FieldValues("num138", CStr(.LimSuperior), ModEnums.FieldType.Numeric))
                    oDetItem.Add(New CLS_FieldValues("num139", CStr(.CuotaFija), ModEnums.FieldType.Numeric))
                    oDetItem.Add(New CLS_FieldValues("num140", CStr(.PorcExedente), ModEnums.FieldType.Numeric))
                End With
                oListDetails.Add(oDetItem)

            Next

            Return Functions.InsertinBook(BookName, oListHeader, oListDetails, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim sMsg As String = String.Format("CLS_TablaArt114DAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same lists as Insert, but passes the entity's own Id to Functions.UpdateinBook to
    ''' pick the record, and returns that call's result as it is.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_TablaArt114Info) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para TablaArt114.")

            '------------------------------------------------------------------------------
            'Updating Header
            '------------------------------------------------------------------------------
            With EntityObject
                Dim oListHeader As New List(Of CLS_FieldValues)
                oListHeader.Add(New CLS_FieldValues("txt68", .Descripcion, ModEnums.FieldType.Text))
                oListHeader.Add(New CLS_FieldValues("cve75", .Clave, ModEnums.FieldType.Key))
                oListHeader.Add(New CLS_FieldValues("num51", CStr(.Subsidio), ModEnums.FieldType.Numeric))

                '------------------------------------------------------------------------------
                'Updating Details
                '------------------------------------------------------------------------------
                Dim oListDetails As New List(Of List(Of CLS_FieldValues))
                For Each aDetailitem As CLS_TablaArt114DETInfo In EntityObject.Detalle
                    Dim oDetItem As New List(Of CLS_FieldValues)
                    With aDetailitem
                        oDetItem.Add(New CLS_FieldValues("num137", CStr(.LimInferior), ModEnums.FieldType.Numeric))
                        oDetItem.Add(New CLS_FieldValues("num138", CStr(.LimSuperior), ModEnums.FieldType.Numeric))
                        oDetItem.Add(New CLS_FieldValues("num139", CStr(.CuotaFija), ModEnums.FieldType.Numeric))
                        oDetItem.Add(New CLS_FieldValues("num140", CStr(.PorcExedente), ModEnums.FieldType.Numeric))
                    End With
                    oListDetails.Add(oDetItem)
                Next

                ' .Id here means EntityObject.Id because the inner With over aDetailitem has
                ' already ended; returning from inside With and Try leaves both normally.
                Return Functions.UpdateinBook(BookName, oListHeader, oListDetails, .Id, CONFIG.SystemConnectionString)
            End With
        Catch ex As Exception
            ' Failures are logged and rethrown with the "CLS_TablaArt114DAL.Update: " prefix, so
            ' callers can tell which method failed.
            Dim sMsg As String = String.Format("CLS_TablaArt114DAL.Update: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function
    

End Class

End Namespace
