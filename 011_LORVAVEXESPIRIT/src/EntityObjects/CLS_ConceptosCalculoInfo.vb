Namespace EntityObjects
    ''' <summary>
    ''' A concept of a calculation list (book "Conceptos de Calculo", dbCONCEPTOSCALCULO): the concept's
    ''' key, the procedure that calculates it, and the values of its last calculation.
    ''' </summary>
    Public Class CLS_ConceptosCalculoInfo
        Public Property Id As Integer
        Public Property Clave As String
        Public Property IdProcedimiento As Integer
        Public Property Cap1 As Double
        Public Property Cap2 As Double
        Public Property Cap3 As Double
        Public Property Total As Double
    End Class
End Namespace
