-- sp_CAT_GetPuestos_ @CLAVE_EMPRESA, @CLAVE_DEPTO, @CLAVE_PUESTO (CLS_GENERAL.GetCatPuestos): the company's positions of the department,
-- or the one named, with the factor type, salary, positions, union fee and STPS occupation NC620010's grid shows, and what NC620011
-- keeps of each ('' for a text not kept).
SELECT cve10, txt6, CLAVE_DEPTO, txt342, num9, num10, CUOTA_SINDICAL AS cuota_sindical, CVE_STPS_OCUPACION AS OCUP_STPS,
  IFNULL(cve_puesto_jerarquica, '0') AS cve_puesto_jerarquica, IFNULL(txt236, '') AS txt236, IFNULL(txt237, '') AS txt237, IFNULL(txt238, '') AS txt238,
  IFNULL(CVE_STPS_OCUPACION, '') AS CVE_STPS_OCUPACION, PROY_IMPORTE, PROY_DIAS, PROY_HORAS, PROY_PDOM, PROY_CEXTRA, VALES_FRECUENCIA, VALES_MES,
  VALES_TIPO, VALES_VALOR, TOPE_SM, ACTIVO
FROM dbENC5 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND (@CLAVE_DEPTO = '' OR CLAVE_DEPTO = @CLAVE_DEPTO)
  AND (@CLAVE_PUESTO = '' OR cve10 = @CLAVE_PUESTO) ORDER BY cve10;
