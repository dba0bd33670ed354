-- sp_CLS_CATALOGOS_GetPropiedadesPerfilUsuario_ @LOGIN (CLS_CATALOGOS.GetPropiedadesPerfilUsuario): the properties of the user's profile.
SELECT CLAVE_PERFIL, REQ_ACCESO, REQ_MODIFICAR FROM dbPERFILES_USUARIO WHERE CLAVE_USUARIO = @LOGIN;
