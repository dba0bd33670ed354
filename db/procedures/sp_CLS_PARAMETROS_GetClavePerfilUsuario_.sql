-- sp_CLS_PARAMETROS_GetClavePerfilUsuario_ @LOGIN (CLS_PARAMETROS.GetClavePerfilUsuario): the key of the user's profile.
SELECT CLAVE_PERFIL FROM dbPERFILES_USUARIO WHERE CLAVE_USUARIO = @LOGIN;
