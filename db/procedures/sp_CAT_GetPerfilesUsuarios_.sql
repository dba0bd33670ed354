-- sp_CAT_GetPerfilesUsuarios_ @CLAVE_USUARIO, @OPERACION, @DBPASS (CLS_GENERAL.GetCatPerfilesUsuario): the users and their profile, or one.
SELECT LOGIN AS clave_usuario, NOMBRE AS nombre, PERMISO AS perfil FROM USUARIOS WHERE @CLAVE_USUARIO = '' OR LOGIN = @CLAVE_USUARIO ORDER BY LOGIN;
