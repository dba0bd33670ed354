-- sp_CAT_GetPerfilesUsuarios_ @CLAVE_USUARIO, @OPERACION, @DBPASS (CLS_GENERAL.GetCatPerfilesUsuario): the users with a profile (dbPERFILES_USUARIO:
-- its key, its description as perfil, and its properties; NC640010's list, NC640011's Editar), or the one given; with @OPERACION A the users
-- with none yet, to whom NC640011 gives one.
SELECT U.LOGIN AS clave_usuario, U.NOMBRE AS nombre, F.descripcion AS perfil, P.CLAVE_PERFIL AS clave_perfil, P.REQ_ACCESO, P.REQ_MODIFICAR
FROM USUARIOS U LEFT JOIN dbPERFILES_USUARIO P ON P.CLAVE_USUARIO = U.LOGIN LEFT JOIN dbPERFILES F ON F.clave = P.CLAVE_PERFIL
WHERE (@CLAVE_USUARIO = '' OR U.LOGIN = @CLAVE_USUARIO) AND CASE WHEN @OPERACION = 'A' THEN P.CLAVE_USUARIO IS NULL ELSE P.CLAVE_USUARIO IS NOT NULL END
ORDER BY U.LOGIN;
