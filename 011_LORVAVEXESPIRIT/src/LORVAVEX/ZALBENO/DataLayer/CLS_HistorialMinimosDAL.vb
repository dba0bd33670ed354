' Reads and writes a single "historial de minimos" record: one header row holding a date and four
' numeric values, with no detail rows. GetEntityObject looks up the header table name for
' BookName, reads the row whose num_doc matches and copies its columns into the entity. Insert and
' Update send the same six columns, document number included, to InsertinBook or UpdateinBook with
' Nothing for the subsets.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.ZALBENO.EntityObjects
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL

Namespace Global.LORVAVEX.ZALBENO.DataLayer

Public Class CLS_HistorialMinimosDAL
    'Definición de constantes para la clase
    Public Const BookName As String = "historial de minimos"
    Public Const SubSetName As String = "SubSet-historial de minimos"
    Public Const HeaderTableName As String = "dbENC11"
    Public Const DetailTableName As String = "dbDET11"

    ''' <summary>
    ''' Num_Doc is formatted straight into the SQL, so Num_Doc = 3 queries "... where num_doc = 3";
    ''' only the first row returned is read.
    ''' </summary>
    Public Function GetEntityObject(Num_Doc As Integer) As CLS_HistorialMinimosInfo
        Try
            Dim strHEADERTABLENAME As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", strHEADERTABLENAME, Num_Doc), CONFIG.SystemConnectionString)

            ' With no matching row the object keeps all its defaults; when a row is found, Id is
            ' set from the requested document number.
            Dim _Object As New CLS_HistorialMinimosInfo
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    _Object.Id = Num_Doc
                    ' A null date becomes Nothing and each null amount becomes 0, so a stored row
                    ' with empty columns reads back the same as an unset entity.
                    _Object.Fecha = IIf(IsDBNull(dt.Rows(0)("fha17")), Nothing, dt.Rows(0)("fha17"))
                    _Object.ZonaA = IIf(IsDBNull(dt.Rows(0)("num17")), 0, dt.Rows(0)("num17"))
                    _Object.ZonaB = IIf(IsDBNull(dt.Rows(0)("num18")), 0, dt.Rows(0)("num18"))
                    _Object.ZonaC = IIf(IsDBNull(dt.Rows(0)("num19")), 0, dt.Rows(0)("num19"))
                    _Object.Tope = IIf(IsDBNull(dt.Rows(0)("num20")), 0, dt.Rows(0)("num20"))
                End If
            End If
            Return _Object
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_HistorialMinimosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the Hijos book, the caller supplies the document number: Num_Doc is sent from .Id
    ''' with no type tag, while the date and the four amounts carry _Fecha and _Numero.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_HistorialMinimosInfo) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Historial De Minimos.")
            Dim fields As New List(Of CLS_FieldValues)

            With EntityObject
                fields.Add(New CLS_FieldValues("Num_Doc", .Id))
                fields.Add(New CLS_FieldValues("fha17", .Fecha, FieldType._Fecha))
                fields.Add(New CLS_FieldValues("num17", .ZonaA, FieldType._Numero))
                fields.Add(New CLS_FieldValues("num18", .ZonaB, FieldType._Numero))
                fields.Add(New CLS_FieldValues("num19", .ZonaC, FieldType._Numero))
                fields.Add(New CLS_FieldValues("num20", .Tope, FieldType._Numero))

                ' Nothing is passed for subsets because this book stores no detail rows; the
                ' integer from InsertinBook is returned unchanged.
                Dim idTemp As Integer = InsertinBook(BookName, fields, Nothing, CONFIG.SystemConnectionString)
                Return idTemp
            End With
        Catch ex As Exception
            ' Errors are logged to the console and rethrown as a plain Exception with this
            ' method's name prefixed to the message.
            Dim strError As String = String.Format("CLS_HistorialMinimosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function

    ''' <summary>
    ''' Id is used twice, as the Num_Doc field value and as the key passed to UpdateinBook, so both
    ''' point at the same document; the returned integer comes straight from UpdateinBook.
    ''' </summary>
    Public Function Update(EntityObject As CLS_HistorialMinimosInfo) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Historial De Minimos.")
            With EntityObject
                Dim fields As New List(Of CLS_FieldValues)
                With EntityObject
                    fields.Add(New CLS_FieldValues("Num_Doc", .Id))
                    fields.Add(New CLS_FieldValues("fha17", .Fecha, FieldType._Fecha))
                    fields.Add(New CLS_FieldValues("num17", .ZonaA, FieldType._Numero))
                    fields.Add(New CLS_FieldValues("num18", .ZonaB, FieldType._Numero))
                    fields.Add(New CLS_FieldValues("num19", .ZonaC, FieldType._Numero))
                    fields.Add(New CLS_FieldValues("num20", .Tope, FieldType._Numero))
                End With
                Dim Actualizados As Integer = UpdateinBook(BookName, fields, Nothing, .Id, CONFIG.SystemConnectionString)
                Return Actualizados
            End With
        Catch ex As Exception
            Dim strError As String = String.Format("CLS_HistorialMinimosDAL.Update: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try
    End Function


End Class

End Namespace
