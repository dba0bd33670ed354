-- sp_CLS_CATALOGOS_GetCatalogoSucursalesUUID_ @LOGIN, @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoSucursalesUUID): the company's branches
-- and the ReciboNet project (Projects.sys) that stamps their receipts, 0 where none.
SELECT S.cve16 AS CLAVE_SUCURSAL, S.txt12 AS nombre_sucursal, S.txt12 AS DES_SUCURSAL, COALESCE(R.ID_RECIBONET, 0) AS ID_RECIBONET
FROM dbENC7 S LEFT JOIN dbRECIBONET_SUCURSAL R ON R.CLAVE_EMPRESA = S.cve349 AND R.CLAVE_SUCURSAL = S.cve16 WHERE S.cve349 = @CLAVE_EMPRESA ORDER BY S.cve16;
