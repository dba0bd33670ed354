''' <summary>
''' The configuration of one time clock (a dbRECONFIG row): its company, reader, tolerances,
''' incidence keys, messages shown at the reader and connection of the clock's PC.
''' </summary>
Public Class CLS_RelojInfo
    ''' <summary>
    ''' Numeric settings start at 0 and text settings at an empty string, so a configuration built
    ''' in code has a value in every property before any row is read into it.
    ''' </summary>
    Public Property Id As Integer
    Public Property Clave As String = String.Empty
    Public Property ClaveEmpresa As String = String.Empty
    Public Property DescripcionReloj As String = String.Empty
    Public Property Mensaje As String = String.Empty
    Public Property ToleranciaEntrada As Integer
    Public Property ToleranciaRetardo As Integer
    Public Property RetardosFalta As Integer
    Public Property TiempoEntreChecada As Integer
    Public Property ClaveAusentismos As String = String.Empty
    Public Property ClaveRetardos As String = String.Empty
    Public Property ClaveHorasExtras As String = String.Empty
    Public Property ClavePrimaDominical As String = String.Empty
    Public Property ClaveFestivo As String = String.Empty
    Public Property ClaveOmision As String = String.Empty
    Public Property IdLector As Integer
    ''' <summary>
    ''' The address and the port are both kept as text, unlike the other numeric settings of the
    ''' reader.
    ''' </summary>
    Public Property Ip As String = String.Empty
    Public Property Puerto As String = String.Empty
    Public Property ShowMensajePersonal As Integer
    Public Property ShowMensajeVencimiento As Integer
    Public Property ShowMensajeCumpleanios As Integer
    Public Property ShowMensajeAniversario As Integer
    Public Property ShowMensajeFestividades As Integer
    ''' <summary>
    ''' Starts at 3 rather than 0, so a new configuration already carries this value when no stored
    ''' one replaces it.
    ''' </summary>
    Public Property VencimientoDiasAnticipo As Integer = 3
    ''' <summary>
    ''' Starts at 12; this and the line above are the only two Integer properties with a nonzero
    ''' starting value.
    ''' </summary>
    Public Property HorasCorteDia As Integer = 12
    Public Property DriverLector As Integer
    Public Property MostrarRegistros As Integer
    Public Property ModeloLector As Integer
    Public Property TomarFecha As Integer
    Public Property EnterAuto As Integer
    Public Property DigitosClave As Integer
    ''' <summary>
    ''' The only Boolean here; other on/off settings, such as the ShowMensaje group and
    ''' Reloj_Activo, are held as Integer or String.
    ''' </summary>
    Public Property HabilitaConec As Boolean
    Public Property PcReloj As String = String.Empty
    Public Property PcIP As String = String.Empty
    Public Property NombreSQL As String = String.Empty
    Public Property UsuarioSQL As String = String.Empty
    Public Property PassSQL As String = String.Empty
    Public Property BaseDatos As String = String.Empty
    Public Property Reloj_Activo As String = String.Empty
    Public Property Nombre_Pc As String = String.Empty
    Public Property OrigenSalida As Integer
    Public Property Verifica_Conexcion As String = String.Empty
    Public Property Verifica_Tiempo As String = String.Empty
    Public Property Tiempo_Mensajes As Integer
    Public Property Mensaje_Salida As String = String.Empty
    Public Property Origen_Operacion As Integer
    Public Property Transfer_auto As String = String.Empty
    Public Property Transfer_Horas As Integer
    ''' <summary>Start of the night shift; an unset value is 1900-01-01, the earliest date the column takes.</summary>
    Public Property Horario_Nocturno As Date = New Date(1900, 1, 1)
End Class
