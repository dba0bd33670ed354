' Converts between CLS_FamiliaresTrabInfo objects and the "Familiares Trab" book, which holds a
' header record and a list of detail rows for each record. GetEntityObject looks up the real
' header and detail table names from the book name. It then reads the header row by document
' number and every detail row for that number. Insert and Update turn the same object back into
' one header field list plus one field list per detail row, and pass them to the shared book
' routines. Every method reports a failure by printing a prefixed message and throwing it again.
Imports System
Imports System.Data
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
    ''' CLS_FamiliaresTrabDAL Data Access Layer
    ''' </summary>
    Public Class CLS_FamiliaresTrabDAL

        ''' <summary>
        ''' The shared Functions routines use this name to find the book's tables and fields.
        ''' </summary>
        Public Const BookName As String = "Familiares Trab"
        Public Const SubSetName As String = "SubSet-Familiares Trab"
        Public Const HeaderTableName As String = "dbENC156"
        Public Const DetailTableName As String = "dbDET156"

        ''' <summary>
        ''' Gets a FamiliaresTrab Item with its detail from the Book
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_FamiliaresTrabInfo
            Try


                ' Table names are looked up from the book name on every call, which takes two
                ' extra calls before the data queries run.
                Dim TableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim DetailtableName = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so the formatted filter is always a plain number. If no header
                ' row matches, ret keeps its default values and no error is raised.
                Dim dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", TableName, Id), CONFIG.SystemConnectionString)

                Dim ret As New CLS_FamiliaresTrabInfo
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' IIf evaluates both branches, so Num_Doc is read even when it is null. A null
                    ' header value becomes an empty string before it is assigned.
                    ret.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    ret.Descripcion0 = IIf(IsDBNull(dt.Rows(0)("cve199")), "", dt.Rows(0)("cve199"))
                End If
                ' The detail query runs even when no header row was found. Because of the
                ' num_doc>0 guard, an Id of 0 or less returns no detail rows: for Id = 0 the
                ' filter becomes num_doc>0 and num_doc=0, which no row can satisfy.
                dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailtableName, Id), CONFIG.SystemConnectionString)
                Dim lsd = New List(Of CLS_FamiliaresTrabDETInfo)
                Dim ObjD As CLS_FamiliaresTrabDETInfo
                ' One CLS_FamiliaresTrabDETInfo is built per row, in query order. Null text
                ' columns become empty strings and a null date becomes Nothing.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each dr As DataRow In dt.Rows
                        ObjD = New CLS_FamiliaresTrabDETInfo
                        ObjD.Nombre = IIf(IsDBNull(dr("txt364")), "", dr("txt364"))
                        ObjD.Parentesco = IIf(IsDBNull(dr("txt365")), "", dr("txt365"))
                        ObjD.Sexo = IIf(IsDBNull(dr("txt366")), "", dr("txt366"))
                        ObjD.FechaNacimiento = IIf(IsDBNull(dr("fha367")), Nothing, dr("fha367"))
                        ' Add needs Detalle to be non-null on a newly created object; otherwise
                        ' the error is caught below and thrown again with the method prefix.
                        ret.Detalle.Add(ObjD)
                    Next
                End If
                Return ret
            Catch ex As Exception
                ' The new exception carries only the text, for example
                ' "CLS_FamiliaresTrabDAL.GetEntityObject: <original message>".
                Dim msg As String = String.Format("CLS_FamiliaresTrabDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Inserts a FamiliaresTrab Item in the Book 
        ''' </summary>
        Public Function Insert(EntityObject As CLS_FamiliaresTrabInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    ' The header has one field, cve199, tagged as Clave. It must name the same
                    ' column that GetEntityObject reads into Descripcion0.
                    Dim HFields As New List(Of CLS_FieldValues)
                    Dim HEntity = EntityObject
                    'Encabezado
                    HFields.Add(New CLS_FieldValues("cve199", HEntity.Descripcion0, ModEnums.FieldType.Clave))
                    HEntity = Nothing
                    'Detalle
                    Dim Details As New List(Of List(Of CLS_FieldValues))
                    Dim DFields As List(Of CLS_FieldValues)
                    Dim DEntity As CLS_FamiliaresTrabDETInfo
                    For Each dett As CLS_FamiliaresTrabDETInfo In EntityObject.Detalle
                        DFields = New List(Of CLS_FieldValues)
                        DEntity = dett
                        DFields.Add(New CLS_FieldValues("txt364", DEntity.Nombre, ModEnums.FieldType.Texto))
                        DFields.Add(New CLS_FieldValues("txt365", DEntity.Parentesco, ModEnums.FieldType.Texto))
                        DFields.Add(New CLS_FieldValues("txt366", DEntity.Sexo, ModEnums.FieldType.Texto))
                        DFields.Add(New CLS_FieldValues("fha367", DEntity.FechaNacimiento, ModEnums.FieldType.Fecha))
                        DEntity = Nothing
                        Details.Add(DFields)
                    Next
                    Return Functions.InsertinBook(BookName, HFields, Details, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    ' This throw is inside the Try, so the caller sees
                    ' "CLS_FamiliaresTrabDAL.Insert: No recibí un parámetro valido para
                    ' FamiliaresTrab."
                    Throw New Exception("No recibí un parámetro valido para FamiliaresTrab.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FamiliaresTrabDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Updates a FamiliaresTrab Item in the Book
        ''' </summary>
        Public Function Update(EntityObject As CLS_FamiliaresTrabInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    ' Inside the With block, .Id below means EntityObject.Id, which picks the
                    ' record that UpdateinBook changes.
                    With EntityObject
                        Dim HFields As New List(Of CLS_FieldValues)
                        Dim HEntity = EntityObject
                        'Encabezado
                        HFields.Add(New CLS_FieldValues("cve199", HEntity.Descripcion0, ModEnums.FieldType.Clave))
                        HEntity = Nothing
                        'Detalle
                        Dim Details As New List(Of List(Of CLS_FieldValues))
                        Dim DFields As List(Of CLS_FieldValues)
                        Dim DEntity As CLS_FamiliaresTrabDETInfo
                        ' Detail rows are rebuilt from the current Detalle exactly as in Insert,
                        ' so a column change must be made in both methods.
                        For Each dett As CLS_FamiliaresTrabDETInfo In EntityObject.Detalle
                            DFields = New List(Of CLS_FieldValues)
                            DEntity = dett
                            DFields.Add(New CLS_FieldValues("txt364", DEntity.Nombre, ModEnums.FieldType.Texto))
                            DFields.Add(New CLS_FieldValues("txt365", DEntity.Parentesco, ModEnums.FieldType.Texto))
                            DFields.Add(New CLS_FieldValues("txt366", DEntity.Sexo, ModEnums.FieldType.Texto))
                            DFields.Add(New CLS_FieldValues("fha367", DEntity.FechaNacimiento, ModEnums.FieldType.Fecha))
                            DEntity = Nothing
                            Details.Add(DFields)
                        Next
                        Return Functions.UpdateinBook(BookName, HFields, Details, .Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí un parámetro valido para FamiliaresTrab.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FamiliaresTrabDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class
End Namespace
