-- sp_CLS_CATALOGOS_GetFactoresIntegracionDetallePorEmpresa_ @CLAVE, @CLAVE_EMPRESA (CLS_CATALOGOS.GetFactoresIntegracionDetallePorEmpresa): the
-- company's factor type by years of service.
SELECT D.cve9 AS anio, D.num2 AS aguinaldo, D.num3 AS vacaciones, D.num4 AS prima, COALESCE(D.P_EXTRA, 0) AS p_extra, COALESCE(D.P_EXTRADIAS, 0) AS p_extradias,
  COALESCE(D.VARIABLE, 0) AS variable, COALESCE(D.IMPORTE_ANUAL, 0) AS importe_anual, D.num7 AS factor
FROM dbENC4 F INNER JOIN dbDET4 D ON D.NUM_DOC = F.NUM_DOC WHERE F.CLAVE_EMPRESA = @CLAVE_EMPRESA AND F.cve6 = @CLAVE ORDER BY D.cve9;
