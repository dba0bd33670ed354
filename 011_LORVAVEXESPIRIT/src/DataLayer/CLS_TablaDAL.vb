' Loads and saves a "Tabla" record, made of a header holding one key column and a list of detail
' rows with four numeric columns, through the shared book Functions. GetEntityObject reads the
' header and detail tables by document number into CLS_TablaInfo and CLS_TablaDETInfo. Insert and
' Update turn that entity back into lists of CLS_FieldValues keyed by column name. The column
' pairs must stay identical across the three methods, and every failure is logged and rethrown
' with the class and method name in front of the message.
Imports System.Data.SqlClient
Imports LORVAVEX.CONSOFT.CoreFoundation.Common
Imports LORVAVEX.Espirit.EntityObjects
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK
Imports LORVAVEX.CONSOFT.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

Public Class CLS_TablaDAL

#Region " Consts "
    ''' <summary>
    ''' BookName drives table lookup, inserts and updates; the two table-name constants are not read
    ''' by the methods below.
    ''' </summary>
    Public Const BookName As String = "Tabla"
    Public Const SubSetName As String = "SubSet-Tabla"
    Public Const HeaderTableName As String = "dbENC93"
    Public Const DetailTableName As String = "dbDET93"
#End Region

    ''' <summary>
    ''' Returns a filled entity for document Id. A missing header leaves default header values, and
    ''' detail rows load whether or not a header was found.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_TablaInfo
        Try
            Dim SQL As String
            ' These locals hide the constants above, so table names always come from Functions for
            ' BookName at run time.
            Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim DetailTableName As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
            Dim dtTemp As DataTable
            Dim NewEntityInfo As New CLS_TablaInfo
            Dim NewDetItemInfo As CLS_TablaDETInfo

            '------------------------------------------------------------------------------
            'Encabezado
            '------------------------------------------------------------------------------
            SQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            dtTemp = Procnasa.DataAccess.SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            ' Only row 0 of the header result is used; a DBNull Num_Doc or cve136 is read as "".
            If dtTemp IsNot Nothing AndAlso dtTemp.Rows.Count > 0 Then
                NewEntityInfo.Id = IIf(IsDBNull(dtTemp.Rows(0)("Num_Doc")), "", dtTemp.Rows(0)("Num_Doc"))
                NewEntityInfo.ClaveTabla = IIf(IsDBNull(dtTemp.Rows(0)("cve136")), "", dtTemp.Rows(0)("cve136"))
            End If

            '------------------------------------------------------------------------------
            'Detalle
            '------------------------------------------------------------------------------
            SQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
            ' With num_doc>0 in the filter, an Id of 0 or less returns no detail rows, leaving
            ' Detalle empty.
            dtTemp = Procnasa.DataAccess.SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            Dim oList As New List(Of CLS_TablaDETInfo)
            If dtTemp IsNot Nothing AndAlso dtTemp.Rows.Count > 0 Then
                ' Rows are appended to Detalle in the order the database returns them, because the
                ' query has no ORDER BY.
                For Each dr As DataRow In dtTemp.Rows
                    NewDetItemInfo = New CLS_TablaDETInfo
                    ' num88 to num91 hold LimInferior, LimSuperior, CuotaFija and Porc_Exced; each
                    ' DBNull becomes 0, and Insert and Update write the same pairs back.
                    NewDetItemInfo.LimInferior = IIf(IsDBNull(dr("num88")), 0, dr("num88"))
                    NewDetItemInfo.LimSuperior = IIf(IsDBNull(dr("num89")), 0, dr("num89"))
                    NewDetItemInfo.CuotaFija = IIf(IsDBNull(dr("num90")), 0, dr("num90"))
                    NewDetItemInfo.Porc_Exced = IIf(IsDBNull(dr("num91")), 0, dr("num91"))
                    NewEntityInfo.Detalle.Add(NewDetItemInfo)
                Next
            End If

            Return NewEntityInfo
        Catch ex As Exception
            ' Errors are printed to the console and rethrown as a new Exception that keeps only
            ' the original message, behind the "CLS_TablaDAL.GetEntityObject: " prefix.
            Dim sMsg As String = String.Format("CLS_TablaDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function


    ''' <summary>
    ''' Sends the header list and one list per detail item to Functions.InsertinBook under BookName,
    ''' without an Id, and returns that call's integer unchanged.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_TablaInfo) As Integer
        Try
            ' A Nothing entity stops here with an exception, before any field list is built or
            ' sent.
            If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para Tabla.")

            '------------------------------------------------------------------------------
            'Insertando Encabezado
            '------------------------------------------------------------------------------            
            Dim oListHeader As New List(Of CLS_FieldValues)
            With EntityObject                
                ' The header has a single field, cve136, typed as a key; ClaveTabla is sent as it
                ' is.
                oListHeader.Add(New CLS_FieldValues("cve136", .ClaveTabla, ModEnums.FieldType.Key))
            End With

            '------------------------------------------------------------------------------
            'Insertng Details
            '------------------------------------------------------------------------------
            Dim oListDetails As New List(Of List(Of CLS_FieldValues))
            ' Numbers travel as CStr strings typed Numeric, four per detail item in a fixed order;
            ' for example, a LimInferior of 0 is sent as "0".
            For Each aDetailitem As CLS_TablaDETInfo In EntityObject.Detalle
                Dim oDetItem As New List(Of CLS_FieldValues)

                With aDetailitem
                    oDetItem.Add(New CLS_FieldValues("num88", CStr(.LimInferior), ModEnums.FieldType.Numeric))
                    oDetItem.Add(New CLS_FieldValues("num89", CStr(.LimSuperior), ModEnums.FieldType.Numeric))
                    oDetItem.Add(New CLS_FieldValues("num90", CStr(.CuotaFija), ModEnums.FieldType.Numeric))
                    oDetItem.Add(New CLS_FieldValues("num91", CStr(.Porc_Exced), ModEnums.FieldType.Numeric))
                End With
                oListDetails.Add(oDetItem)

            Next

            Return Functions.InsertinBook(BookName, oListHeader, oListDetails, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim sMsg As String = String.Format("CLS_TablaDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same field lists as Insert but passes the entity's Id to Functions.UpdateinBook to
    ''' choose the record to change, returning its result.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_TablaInfo) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para Tabla.")

            '------------------------------------------------------------------------------
            'Updating Header
            '------------------------------------------------------------------------------
            With EntityObject
                Dim oListHeader As New List(Of CLS_FieldValues)
                oListHeader.Add(New CLS_FieldValues("cve136", .ClaveTabla, ModEnums.FieldType.Key))
               
                '------------------------------------------------------------------------------
                'Updating Details
                '------------------------------------------------------------------------------
                Dim oListDetails As New List(Of List(Of CLS_FieldValues))
                For Each aDetailitem As CLS_TablaDETInfo In EntityObject.Detalle
                    Dim oDetItem As New List(Of CLS_FieldValues)
                    With aDetailitem
                        oDetItem.Add(New CLS_FieldValues("num88", CStr(.LimInferior), ModEnums.FieldType.Numeric))
                        oDetItem.Add(New CLS_FieldValues("num89", CStr(.LimSuperior), ModEnums.FieldType.Numeric))
                        oDetItem.Add(New CLS_FieldValues("num90", CStr(.CuotaFija), ModEnums.FieldType.Numeric))
                        oDetItem.Add(New CLS_FieldValues("num91", CStr(.Porc_Exced), ModEnums.FieldType.Numeric))
                    End With
                    oListDetails.Add(oDetItem)
                Next

                ' .Id refers to EntityObject, since the inner With over each detail item closed
                ' before this line.
                Return Functions.UpdateinBook(BookName, oListHeader, oListDetails, .Id, CONFIG.SystemConnectionString)
            End With
        Catch ex As Exception
            ' Failures carry the "CLS_TablaDAL.Update: " prefix and the original message after
            ' being written to the console.
            Dim sMsg As String = String.Format("CLS_TablaDAL.Update: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function


 
End Class

End Namespace
