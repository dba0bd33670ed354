Imports LORVAVEX.ESPIRIT.Layers.Data
Imports LORVAVEX.ESPIRIT.Layers.Entities

Namespace Business
''' <summary>
''' Passes calls to the hand punch data object, which reads the companies from the database.
''' </summary>
Public Class HandCompanyBusinessObject

    Public Function GetHandCompanyList() As List(Of HandCompanyEntityObject)
        Return New HandPunchDataObject().GetHandCompanyList()
    End Function

End Class
End Namespace
