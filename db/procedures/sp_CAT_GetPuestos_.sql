-- sp_CAT_GetPuestos_ @CLAVE_EMPRESA, @CLAVE_DEPTO, @CLAVE_PUESTO (CLS_GENERAL.GetCatPuestos): the company's positions of the department,
-- or the one named.
SELECT cve10, txt6, CLAVE_DEPTO FROM dbENC5 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND (@CLAVE_DEPTO = '' OR CLAVE_DEPTO = @CLAVE_DEPTO)
  AND (@CLAVE_PUESTO = '' OR cve10 = @CLAVE_PUESTO) ORDER BY cve10;
