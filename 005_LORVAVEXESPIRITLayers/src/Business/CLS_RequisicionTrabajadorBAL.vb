Imports LORVAVEX.ESPIRIT.Layers.Data
Imports LORVAVEX.ESPIRIT.Layers.Entity

Namespace Business
''' <summary>
''' Worker requisitions (dbREQTRABAJADOR). Each call makes a new data object, which checks the
''' connection and the table when it is created.
''' </summary>
Public Class CLS_RequisicionTrabajadorBAL

    ''' <summary>
    ''' A requisition without ID is inserted and gets the new ID; one with an ID is updated. Returns
    ''' the new ID or the rows updated, so 0 means nothing was saved.
    ''' </summary>
    Public Function Save(ByVal RequisicionTrabajadorInfo As CLS_RequisicionTrabajadorInfo) As Integer
        Dim DataObject As New CLS_RequisicionTrabajadorDAL
        If RequisicionTrabajadorInfo IsNot Nothing AndAlso RequisicionTrabajadorInfo.ID = 0 Then
            RequisicionTrabajadorInfo.ID = DataObject.Insert(RequisicionTrabajadorInfo)
            Return RequisicionTrabajadorInfo.ID
        End If
        Return DataObject.Update(RequisicionTrabajadorInfo)
    End Function

    Public Function GetEntityObjects(ByVal Id As Integer) As CLS_RequisicionTrabajadorInfo
        Return New CLS_RequisicionTrabajadorDAL().GetEntityObjects(Id)
    End Function

    Public Function Delete(ByVal Id As Integer) As Integer
        Return New CLS_RequisicionTrabajadorDAL().Delete(Id)
    End Function

    Public Function GetActiveEntityObject() As List(Of CLS_RequisicionTrabajadorInfo)
        Return New CLS_RequisicionTrabajadorDAL().GetActiveEntityObject()
    End Function

    Public Function GetInActiveEntityObject() As List(Of CLS_RequisicionTrabajadorInfo)
        Return New CLS_RequisicionTrabajadorDAL().GetInActiveEntityObject()
    End Function

End Class
End Namespace
