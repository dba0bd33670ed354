Namespace EntityObjects
    ''' <summary>An entry of the import log (table BitacoraImportacion): one import of a month's receipts.</summary>
    Public Class CLS_BitacoraImportacion_INFO
        Public Property Id As Integer
        Public Property UsuarioLogin As String
        Public Property Origen As String = String.Empty
        Public Property Fecha As Date
        Public Property Proceso As String
        Public Property Idproyecto As Integer
        Public Property Anio As Integer
        Public Property Meses As Integer
        Public Property Estatus As String = String.Empty
        Public Property DiaImportMesActual As Integer
        ''' <summary>CI the initial load, CO a later one.</summary>
        Public Property TipoImportacion As String
        Public Property Progreso As Double
        Public Property TotalTrabajadores As Integer
        Public Property TotalComprobantes As Integer
    End Class
End Namespace
