-- sp_CreaPerfilDefault_ @dbPASS (NC630010's Button1): the default profile 999 (TODOS) with every menu option allowed.
INSERT INTO dbPERFILES (clave, descripcion) SELECT '999', 'TODOS' WHERE NOT EXISTS (SELECT 1 FROM dbPERFILES WHERE clave = '999');
DELETE FROM dbPERFILES_DET WHERE CLAVE_PERFIL = '999';
INSERT INTO dbPERFILES_DET (CLAVE_PERFIL, ID, permiso) SELECT '999', Id, 1 FROM dbMENU;
