' Converts between CLS_GeneralesTrabajadorInfo objects and one header record of the "Generales
' Trabajador" book, with no detail rows. The record has four fields: Casa, NombredelConyuge,
' FechaNacimiento and EdadConyuge. GetEntityObject looks up the header table from the book name
' and reads one row by document number into a new object. Insert and Update each build the same
' four-field header list in the same order and pass it, with Nothing for details, to a shared
' Functions routine. Errors are printed to the console and thrown again with a prefixed message.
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
    ''' CLS_GeneralesTrabajadorDAL Data Access Layer
    ''' </summary>
    Public Class CLS_GeneralesTrabajadorDAL

        ''' <summary>
        ''' The shared routines use this name to find the book's tables.
        ''' </summary>
        Public Const BookName As String = "Generales Trabajador"
        Public Const SubSetName As String = "SubSet-Generales Trabajador"
        Public Const HeaderTableName As String = "dbENC157"
        Public Const DetailTableName As String = "dbDET157"
#Region " Original Methods "

        ''' <summary>
        ''' Gets a GeneralesTrabajador Item from the Book
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_GeneralesTrabajadorInfo
            Try


                Dim TableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' The filter is the integer Id. When no row matches, ret is returned with its
                ' default values and no exception is raised.
                Dim dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", TableName, Id), CONFIG.SystemConnectionString)
                Dim ret As New CLS_GeneralesTrabajadorInfo
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ret.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    ret.Casa = IIf(IsDBNull(dt.Rows(0)("txt368")), "", dt.Rows(0)("txt368"))
                    ret.NombredelConyuge = IIf(IsDBNull(dt.Rows(0)("txt369")), "", dt.Rows(0)("txt369"))
                    ' Unlike the text columns, a null fha370 gives Nothing rather than an empty
                    ' string.
                    ret.FechaNacimiento = IIf(IsDBNull(dt.Rows(0)("fha370")), Nothing, dt.Rows(0)("fha370"))
                    ' EdadConyuge is read from txt371 and written back tagged Texto, not as a
                    ' number.
                    ret.EdadConyuge = IIf(IsDBNull(dt.Rows(0)("txt371")), "", dt.Rows(0)("txt371"))

                End If
                Return ret
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_GeneralesTrabajadorDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Inserts a GeneralesTrabajador Item in the Book 
        ''' </summary>
        Public Function Insert(EntityObject As CLS_GeneralesTrabajadorInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    Dim HFields As New List(Of CLS_FieldValues)
                    Dim HEntity = EntityObject
                    'Encabezado
                    HFields.Add(New CLS_FieldValues("txt368", HEntity.Casa, ModEnums.FieldType.Texto))
                    HFields.Add(New CLS_FieldValues("txt369", HEntity.NombredelConyuge, ModEnums.FieldType.Texto))
                    HFields.Add(New CLS_FieldValues("fha370", HEntity.FechaNacimiento, ModEnums.FieldType.Fecha))
                    HFields.Add(New CLS_FieldValues("txt371", HEntity.EdadConyuge, ModEnums.FieldType.Texto))
                    HEntity = Nothing
                    ' Passing Nothing for the detail argument means this book stores header fields
                    ' only.
                    Return Functions.InsertinBook(BookName, HFields, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    ' This is raised inside the Try, so callers get it with the prefix
                    ' "CLS_GeneralesTrabajadorDAL.Insert: ".
                    Throw New Exception("No recibí el parámetro de Generales Trabajador.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_GeneralesTrabajadorDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Updates a GeneralesTrabajador Item in the Book
        ''' </summary>
        Public Function Update(EntityObject As CLS_GeneralesTrabajadorInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    Dim HFields As New List(Of CLS_FieldValues)
                    Dim HEntity = EntityObject
                    'Encabezado
                    HFields.Add(New CLS_FieldValues("txt368", HEntity.Casa, ModEnums.FieldType.Texto))
                    HFields.Add(New CLS_FieldValues("txt369", HEntity.NombredelConyuge, ModEnums.FieldType.Texto))
                    HFields.Add(New CLS_FieldValues("fha370", HEntity.FechaNacimiento, ModEnums.FieldType.Fecha))
                    HFields.Add(New CLS_FieldValues("txt371", HEntity.EdadConyuge, ModEnums.FieldType.Texto))
                    HEntity = Nothing
                    Return Functions.InsertinBook(BookName, HFields, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de Generales Trabajador.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_GeneralesTrabajadorDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
#End Region


    End Class
End Namespace
