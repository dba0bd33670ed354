-- sp_CAT_GetSucursales_ @CLAVE_EMPRESA, @CLAVE_SUCURSAL (CLS_GENERAL.GetCatSucursales, NC580010, NC580011): the company's branches, or the
-- one given, with every column the branch capture shows ('' for a text not kept).
SELECT NUM_DOC, cve16, cve349, txt12, IFNULL(txt163, '') AS txt163, IFNULL(txt318, '') AS txt318, IFNULL(txt389, '') AS txt389,
  IFNULL(txt317, '') AS txt317, IFNULL(txt316, '') AS txt316, IFNULL(txt315, '') AS txt315, IFNULL(txt314, '') AS txt314, IFNULL(num148, '') AS num148,
  IFNULL(num149, '') AS num149, IFNULL(num150, '') AS num150, IFNULL(num151, '') AS num151, IFNULL(nomcomercial, '') AS nomcomercial,
  IFNULL(txt13, '') AS txt13, IFNULL(representante1, '') AS representante1, IFNULL(ocupacion1, '') AS ocupacion1,
  IFNULL(representante2, '') AS representante2, IFNULL(ocupacion2, '') AS ocupacion2, IFNULL(num146, '') AS num146, IFNULL(subclave, '') AS subclave,
  IFNULL(SERIE_TIMBRADO, '') AS SERIE_TIMBRADO, ID_RECIBONET, IFNULL(CLAVE_STPS, '') AS CLAVE_STPS, RECIBONET, AUDITANET, GUARDATA, COMMAN
FROM dbENC7 WHERE cve349 = @CLAVE_EMPRESA AND (IFNULL(@CLAVE_SUCURSAL, '') = '' OR cve16 = @CLAVE_SUCURSAL) ORDER BY cve16;
