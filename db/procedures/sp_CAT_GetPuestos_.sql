-- sp_CAT_GetPuestos_ @CLAVE_EMPRESA, @CLAVE_DEPTO, @CLAVE_PUESTO (CLS_GENERAL.GetCatPuestos): the company's positions of the department,
-- or the one named, with the factor type, salary, positions, union fee and STPS occupation NC620010's grid shows.
SELECT cve10, txt6, CLAVE_DEPTO, txt342, num9, num10, CUOTA_SINDICAL AS cuota_sindical, CVE_STPS_OCUPACION AS OCUP_STPS FROM dbENC5 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND (@CLAVE_DEPTO = '' OR CLAVE_DEPTO = @CLAVE_DEPTO)
  AND (@CLAVE_PUESTO = '' OR cve10 = @CLAVE_PUESTO) ORDER BY cve10;
