' Loads and saves a "Hijos" record made of one header row plus any number of detail rows, using
' the book helpers from the CoreFoundation data layer. GetEntityObject resolves both table names
' from BookName, reads the header row for a document number, then appends every detail row with
' that number to the entity's Detalle list. Insert and Update go the other way: header columns
' form one field list and each detail item its own list, passed to InsertinBook or UpdateinBook.
' Column names must stay matched across all three methods.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
Imports LORVAVEX.ZALBENO.EntityObjects
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL

Namespace Global.LORVAVEX.ZALBENO.DataLayer

Public Class CLS_HijosDAL
    'Definición de constantes para la clase
    Public Const BookName As String = "Hijos"
    Public Const SubSetName As String = "SubSet-Hijos"
    Public Const HeaderTableName As String = "dbENC184"
    Public Const DetailTableName As String = "dbDET184"

    ''' <summary>
    ''' Always returns a new entity: with no header row, Id and Nombre keep their defaults, yet
    ''' detail rows are still read. Id is formatted straight into the SQL, so Id = 7 gives "...
    ''' where num_doc = 7"; only the first header row returned is used.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_HijosInfo
        Try
            Dim strHEADERTABLENAME As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim strDETAILTABLENAME As String = GetDetailTableName(BookName, CONFIG.SystemConnectionString)

            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", strHEADERTABLENAME, Id), CONFIG.SystemConnectionString)

            Dim _Object As New CLS_HijosInfo
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then

                    _Object.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))


                    _Object.Nombre = IIf(IsDBNull(dt.Rows(0)("txt465")), "", dt.Rows(0)("txt465"))

                End If
            End If

            ' Because of the num_doc>0 guard, Id = 0 yields "(num_doc>0)and(num_doc=0)", which
            ' matches nothing, so no details load for ids of zero or below.
            Dim strSQL As String = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", strDETAILTABLENAME, Id)
            dt = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

            Dim DetalleList As New List(Of CLS_HijosDETInfo)
            Dim DetalleObject As CLS_HijosDETInfo
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    For Each Item As DataRow In dt.Rows
                        DetalleObject = New CLS_HijosDETInfo

                        ' Null columns become "" for the name, 0 for the age and Nothing for the
                        ' birth date, so callers never receive DBNull in a detail item.
                        DetalleObject.Nombre = IIf(IsDBNull(Item("txt466")), "", Item("txt466"))
                        DetalleObject.Edad = IIf(IsDBNull(Item("num247")), 0, Item("num247"))
                        DetalleObject.FechaNacimiento = IIf(IsDBNull(Item("fha467")), Nothing, Item("fha467"))

                        _Object.Detalle.Add(DetalleObject)

                    Next
                End If
            End If

            Return _Object
        Catch ex As Exception
            ' Every failure, a missing column included, is written to the console and rethrown as
            ' a plain Exception whose message carries this method's name in front of the original
            ' text.
            Dim strError As String = String.Format("CLS_HijosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Only Nombre goes into the header and no document number is sent; the integer from
    ''' InsertinBook is returned unchanged. An empty Detalle gives an empty subsets list, not
    ''' Nothing.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_HijosInfo) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para Hijos.")

            Dim fields As New List(Of CLS_FieldValues)

            With EntityObject
                fields.Add(New CLS_FieldValues("txt465", .Nombre))

            End With

            Dim subsets As New List(Of List(Of CLS_FieldValues))
            For Each DETAILobject As CLS_HijosDETInfo In EntityObject.Detalle
                Dim subset As New List(Of CLS_FieldValues)

                With DETAILobject

                    subset.Add(New CLS_FieldValues("txt466", .Nombre))
                    subset.Add(New CLS_FieldValues("num247", .Edad, FieldType._Numero))
                    subset.Add(New CLS_FieldValues("fha467", .FechaNacimiento, FieldType._Fecha))
                End With
                subsets.Add(subset)
            Next
            Dim idTemp As Integer = InsertinBook(BookName, fields, subsets, CONFIG.SystemConnectionString)

            Return idTemp

        Catch ex As Exception
            Dim strError As String = String.Format("CLS_HijosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same field lists as Insert, one subset per item currently in Detalle, and passes
    ''' the entity's Id as the document key; the count from UpdateinBook is returned as is.
    ''' </summary>
    Public Function Update(EntityObject As CLS_HijosInfo) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para Hijos.")

            With EntityObject


                Dim fields As New List(Of CLS_FieldValues)
                With EntityObject
                    fields.Add(New CLS_FieldValues("txt465", .Nombre))

                End With

                Dim subsets As New List(Of List(Of CLS_FieldValues))
                For Each DETAILobject As CLS_HijosDETInfo In EntityObject.Detalle
                    Dim subset As New List(Of CLS_FieldValues)
                    With DETAILobject

                        subset.Add(New CLS_FieldValues("txt466", .Nombre))
                        subset.Add(New CLS_FieldValues("num247", .Edad, FieldType._Numero))
                        subset.Add(New CLS_FieldValues("fha467", .FechaNacimiento, FieldType._Fecha))
                    End With
                    subsets.Add(subset)
                Next

                Dim Actualizados As Integer = UpdateinBook(BookName, fields, subsets, .Id, CONFIG.SystemConnectionString)
                Return Actualizados

            End With
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_HijosDAL.Update: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function


End Class

End Namespace
