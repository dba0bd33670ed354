-- sp_CAP_InsertCompaniaLogo_ @CLAVE_COMPANIA, @nombre_compania, @CLAVE_SUCURSAL, @nombre_sucursal, @logo (CLS_GENERAL.InsertLogo, NC440010, NC440011):
-- the company's and branch's logo, replacing the one kept.
DELETE FROM dbLOGOS WHERE CLAVE_COMPANIA = @CLAVE_COMPANIA AND IFNULL(CLAVE_SUCURSAL, '') = IFNULL(@CLAVE_SUCURSAL, '');
INSERT INTO dbLOGOS (CLAVE_COMPANIA, nombre_compania, CLAVE_SUCURSAL, nombre_sucursal, logo) VALUES (@CLAVE_COMPANIA, @nombre_compania, @CLAVE_SUCURSAL, @nombre_sucursal, @logo);
