''' <summary>
''' One clock punch, as dbTBCHECA holds it: the worker, company, shift and reader, the date, the
''' origin date of its pair, the time as "HH:mm" text, the type (1 check-in, 2 check-out) and the
''' sequence of the pair. Text defaults to empty so that every insert parameter has a value.
''' </summary>
Public Class CLS_ChecadaInfo
    Public Property ClaveTrabajador As String = String.Empty
    Public Property ClaveEmpresa As String = String.Empty
    Public Property ClaveTurno As String = String.Empty
    Public Property ClaveLector As String = String.Empty
    Public Property Fecha As Date
    Public Property FechaOrigen As Date
    Public Property Hora As String = String.Empty
    Public Property Tipo As Integer
    Public Property Secuencia As Integer
    Public Property Autoriza As String = String.Empty
    Public Property Descripcion As String = String.Empty
    ''' <summary>1 when a pair is filed under the date of its exit (the clock's ORIGEN_SALIDA).</summary>
    Public Property OrigenSal As Integer
    ''' <summary>The dbTBCHECA id of the entry this exit closes; 0 when unknown.</summary>
    Public Property IdUltEntrada As Integer
End Class
