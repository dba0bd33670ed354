' Converts between CLS_FrecuenciaInfo objects and one header record of the "Frecuencia" book: a
' description text field and a key field, with no detail rows. GetEntityObject looks up the header
' table from the book name and reads one row by document number. Insert and Update build the same
' two-field header list and pass Nothing for details to the shared book routines; Update also
' passes the object's Id. Failures are printed and thrown again with a prefix naming the class and
' method.
Imports System
Imports Microsoft
Imports Microsoft.VisualBasic
Imports LORVAVEX.CONSOFT.CoreFoundation.Common
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.CONSOFT.Data
Imports LORVAVEX.CONSOFT.Validation
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Collections.Generic


Namespace DataLayer

    ''' <summary>
    ''' CLS_FrecuenciaDAL Data Access Layer
    ''' </summary>
    Public Class CLS_FrecuenciaDAL

        ''' <summary>
        ''' The shared Functions routines use this name to find this book's header table.
        ''' </summary>
        Public Const BookName As String = "Frecuencia"
        Public Const SubSetName As String = "SubSet-Frecuencia"
        Public Const HeaderTableName As String = "dbENC60"
        Public Const DetailTableName As String = "dbDET60"
#Region " Original Methods "

        ''' <summary>
        ''' Gets a Frecuencia Item from the Book
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_FrecuenciaInfo
            Try


                Dim TableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' A missing row is not an error: ret comes back with default values, so callers
                ' cannot tell "not found" apart from an empty record by catching an exception.
                Dim dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", TableName, Id), CONFIG.SystemConnectionString)
                Dim ret As New CLS_FrecuenciaInfo
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Null columns become empty strings. IIf evaluates both arguments, so each
                    ' column must exist even when its value is null.
                    ret.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    ret.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt86")), "", dt.Rows(0)("txt86"))
                    ret.Clave = IIf(IsDBNull(dt.Rows(0)("cve104")), "", dt.Rows(0)("cve104"))

                End If
                Return ret
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FrecuenciaDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Inserts a Frecuencia Item in the Book 
        ''' </summary>
        Public Function Insert(EntityObject As CLS_FrecuenciaInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    Dim HFields As New List(Of CLS_FieldValues)
                    Dim HEntity = EntityObject
                    'Encabezado
                    HFields.Add(New CLS_FieldValues("txt86", HEntity.Descripcion, ModEnums.FieldType.Texto))
                    HFields.Add(New CLS_FieldValues("cve104", HEntity.Clave, ModEnums.FieldType.Clave))
                    HEntity = Nothing
                    ' Passing Nothing for the detail argument makes this a header-only insert.
                    Return Functions.InsertinBook(BookName, HFields, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí al menos un parámetro valido para insertar en Frecuencia.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FrecuenciaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Updates a Frecuencia Item in the Book
        ''' </summary>
        Public Function Update(EntityObject As CLS_FrecuenciaInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    Dim HFields As New List(Of CLS_FieldValues)
                    Dim HEntity = EntityObject
                    'Encabezado
                    HFields.Add(New CLS_FieldValues("txt86", HEntity.Descripcion, ModEnums.FieldType.Texto))
                    HFields.Add(New CLS_FieldValues("cve104", HEntity.Clave, ModEnums.FieldType.Clave))
                    HEntity = Nothing
                    ' EntityObject.Id picks the record to update. An object read from a missing
                    ' row still carries its default Id.
                    Return Functions.UpdateinBook(BookName, HFields, Nothing, EntityObject.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí al menos un parámetro valido para actualizar en Frecuencia.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FrecuenciaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
#End Region


    End Class
End Namespace
