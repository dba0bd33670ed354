Imports LORVAVEX.PROCNASA.Classes

Namespace LORVAVEX.PROCNASA
    ''' <summary>
    ''' The values every program sets at its start: the configuration it read and the user who logged in.
    ''' </summary>
    Public Module [GLOBAL]
        Public gCONFIG As CLS_Config99
        Public CONFIG As CLS_Config99
        Public gUSUARIO As CLS_USUARIO
    End Module
End Namespace
