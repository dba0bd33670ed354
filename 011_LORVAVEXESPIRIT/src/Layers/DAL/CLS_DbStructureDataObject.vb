' Declares a data-layer class that has one integer-returning function and no fields.
Namespace Layers.DAL
    Public Class CLS_DbStructureDataObject

        Function CrateTable() As Integer


        End Function

    End Class


End Namespace
