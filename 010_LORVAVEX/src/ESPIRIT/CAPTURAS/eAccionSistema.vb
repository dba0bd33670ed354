Namespace ESPIRIT.CAPTURAS
''' <summary>The actions a user's permissions grant (CLS_USUARIO.Permiso), by their number.</summary>
Public Enum eAccionSistema
    Consultar = 1
End Enum
End Namespace
